' Computes payroll provision amounts and period totals for one worker. Each public c_ routine
' takes a worker, a period and that worker's keyed concept collection, reads totals that earlier
' concepts must already hold (DAUS, DINCAP, DNOM, SEPD, DPEND, PERC, DEDU), and writes its result
' back into one or more concept Totals in the same collection. Rates and day counts come from
' gPARAMS02 and from the tables dbPORCIMSS, gdtREgPATRONALES and dbTIPOSINTEGRACION.
' c_CHEQ_NOMINA_ELECTRONICA2_ reads PERC and DEDU, so c_PERC_PERCEPCIONES_ and c_DEDU_DEDUCCIONES_
' must run before it. Every routine catches any exception and shows it in a message box instead of
' raising it, so totals assigned before the failure stay in place.
Imports System.Windows.Forms
Imports MinetraLogic.v5_2_5_2
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_CALCULO
Partial Public Class CLS_TALVITIA
    Implements I_FORMULARIO

    'PIMSP	103	N	1	IMSS PROVISION DEBDITOS
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Builds PIMSP as the sum of eight terms, each a salary base times a day count times a
        ' percentage rate divided by 100. The IV and CV terms are also copied into PROIV and
        ' PROCV.
        Try

            Dim mPERIODOTrabajado As CLS_PERIODO
            Dim mCVECTdelP As CLS_COLLECTION_CONCEPTOS

            mPERIODOTrabajado = mPERIODO
            mCVECTdelP = mCONCEPTOS

            Dim sm As Double 'EL MINIMO
            ' sm is UMA_Diario only when the PIMSP concept's AplicaUma is exactly "SI"; otherwise
            ' it is SalarioMinimoDf. Both thresholds below and the capped bases scale from it.
            sm = IIf(mCVECTdelP("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim sm_3sm As Double
            ' Despite its name this is 25 times sm; for example sm = 100 gives 2500. At or above
            ' it, the IV and CV terms switch from the integrated salary to sm * ivst.
            sm_3sm = sm * 25
            Dim sm_3Terceras As Double
            ' Three times sm; only the integrated salary above this amount is charged in RRCICV.
            sm_3Terceras = sm * 3
            Dim bDiaS As Integer
            ' A period category starting with "S" adds one day to every day count below. Any other
            ' first letter, or an empty category, adds none.
            bDiaS = IIf(Mid(mPERIODOTrabajado.Categoria, 1, 1) = "S", 1, 0)
            Dim MesUnDia As Integer
            Dim DiasDelMes As Integer
            DiasDelMes = DateTime.DaysInMonth(Year(mPERIODOTrabajado.FechaInicial), Month(mPERIODOTrabajado.FechaInicial))
            Dim Dias As Integer


            ' MesUnDia stays 0 in this routine, so the extra 31st-day rule used by the other
            ' provisions never applies to PIMSP.
            MesUnDia = 0

            Dim drs As DataRow()
            Dim dr As DataRow


            Dim cfp As Double
            Dim cpp As Double
            Dim pdp As Double
            Dim crpp As Double
            Dim ipp As Double
            Dim ivp As Double
            Dim retiro As Double
            Dim guard As Double
            Dim ivst As Double
            Dim ivstvieja As Double
            Dim nomvie As Double
            Dim cvp As Double
            Dim SEPD_VIE As Double

            ' Takes the newest rate row dated no later than the period's final date. With no
            ' row, every rate stays 0 and each term below is 0.
            drs = dbPORCIMSS.Select("FECHA<='" & mPERIODOTrabajado.FechaFinal & "'", "FECHA DESC")

            ' retiro, cvp and APINF fall back to 0 on DBNull. The other columns are assigned
            ' directly, so a DBNull in any of them raises, and PIMSP keeps its previous value.
            If drs.Length > 0 Then
                dr = drs(0)
                cfp = dr("cfp")
                cpp = dr("cpp")
                pdp = dr("pdp")
                crpp = dr("crpp")
                ivp = dr("ivp")
                guard = dr("guard")
                ivst = dr("ivst")
                retiro = IIf(Not IsDBNull(dr("retiro")), dr("retiro"), 0)
                cvp = IIf(Not IsDBNull(dr("cvp")), dr("cvp"), 0)
                nomvie = IIf(Not IsDBNull(dr("APINF")), dr("APINF"), 0)
            End If


            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim xConcepto As CLS_CONCEPTO

            Conceptos = mCVECTdelP


            Dim FiniPar As Date
            Dim FfinPar As Date


            Dim Total_incapacitados As Integer
            Dim DiasPorIncapacidad As Integer

            ' Total_incapacitados is DAUS minus DINCAP, so later terms that subtract DINCAP +
            ' Total_incapacitados subtract the whole DAUS total. For example, DAUS 3 and DINCAP 1
            ' give 2, and the subtraction is 3.
            Total_incapacitados = Conceptos("DAUS").Total - Conceptos("DINCAP").Total
            DiasPorIncapacidad = Conceptos("DINCAP").Total

            Dim TrabDiasxRiest As Double
            Dim TrabSalxCIETU As Double
            Dim TrabSalxCIETUPrima As Double
            Dim numtrab As Double

            Dim SueldoVestacionesxPrima As Double
            Dim SueldoVestacionesxPrimaCota As Double
            Dim RRCICV As Double
            Dim Prov_Imss As Double
            Dim Prima_riesgo As Double
            Dim PROV_INFONAVIT As Double
            Dim PRI_VAC As Double
            Dim FFPERIODO As Date
            Dim GUARDERIA As Double
            Dim Vie As Boolean
            Dim FechasCotizacion As Double
            Dim mensaje_ven_imss As Boolean
            Dim alta As Double
            Dim bDiaS2 As Integer

            ' The first row matching the worker key supplies the risk percentage. Single quotes
            ' are doubled so the key cannot break the filter, and with no row the rate and the
            ' risk term are 0.
            drs = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Replace("'", "''") & "'")


            If drs.Length > 0 Then
                dr = drs(0)
                Prima_riesgo = dr("RIESGO_TRABAJO")
            Else
                Prima_riesgo = 0

            End If

            'IMSS DE SUELDO BASE	901

            Prov_Imss = sm * (mPERIODOTrabajado.Dias + bDiaS + MesUnDia - DiasPorIncapacidad) * (cfp / 100)
            ' The first four terms use Dias + bDiaS + MesUnDia - DINCAP days. For example, Dias 15
            ' in an "S" period with DINCAP 1 gives 15 days; with sm 100 and cfp 20, Prov_Imss is
            ' 100 * 15 * 0.20 = 300. With integrated salary 400, RRCICV charges (400 - 300) * 15 *
            ' cpp / 100.
            If mTRABAJADOR.SueldoIntegrado > sm_3Terceras Then
                RRCICV = (mTRABAJADOR.SueldoIntegrado - sm_3Terceras) * (mPERIODOTrabajado.Dias + bDiaS + MesUnDia - DiasPorIncapacidad) * (cpp / 100)
            Else
                RRCICV = 0
            End If
            ' The INFONAVIT and GUARDERIA terms use the full integrated salary, with the pdp and
            ' crpp rates respectively.
            PROV_INFONAVIT = (mTRABAJADOR.SueldoIntegrado) * (mPERIODOTrabajado.Dias + bDiaS + MesUnDia - DiasPorIncapacidad) * (pdp / 100)
            GUARDERIA = (mTRABAJADOR.SueldoIntegrado) * (mPERIODOTrabajado.Dias + bDiaS + MesUnDia - DiasPorIncapacidad) * (crpp / 100)
            ' Prima_riesgo is overwritten here, turning the looked-up percentage into an amount.
            ' Its day base subtracts the full DAUS total rather than DINCAP alone.
            Prima_riesgo = (mTRABAJADOR.SueldoIntegrado) * (mPERIODOTrabajado.Dias + bDiaS + MesUnDia - (DiasPorIncapacidad + Total_incapacitados)) * (Prima_riesgo / 100)
            ' The comparison is >=, so a salary exactly equal to 25 * sm already takes the sm *
            ' ivst base. That capped branch also leaves MesUnDia out of the day count.
            If mTRABAJADOR.SueldoIntegrado >= sm_3sm Then
                SueldoVestacionesxPrima = sm * ivst * (mPERIODOTrabajado.Dias + bDiaS - (DiasPorIncapacidad + Total_incapacitados)) * (ivp / 100)
            Else
                SueldoVestacionesxPrima = (mTRABAJADOR.SueldoIntegrado) * (mPERIODOTrabajado.Dias + bDiaS + MesUnDia - (DiasPorIncapacidad + Total_incapacitados)) * (ivp / 100)
            End If
            ' PRI_VAC is computed from the guard rate on the integrated salary, over the
            ' DAUS-reduced day base.
            PRI_VAC = (mTRABAJADOR.SueldoIntegrado) * (mPERIODOTrabajado.Dias + bDiaS + MesUnDia - (DiasPorIncapacidad + Total_incapacitados)) * (guard / 100)
            Dim CUOTA_FIJA As Double
            Dim CUOTA_TERMINO As Double
            Dim VIEJO As Double
            Dim DEDUCCION_PAGADA As Double
            Dim DEDUCCION_INCAPACIDAD_PAGADA As Double
            Dim NOMINA_BRUTA As Double

            ' CUOTA_FIJA follows the same cap rule as the IV term, using the cvp rate, which
            ' defaults to 0 when that column is DBNull.
            If mTRABAJADOR.SueldoIntegrado >= sm_3sm Then
                CUOTA_FIJA = sm * ivst * (mPERIODOTrabajado.Dias + bDiaS + MesUnDia - (DiasPorIncapacidad + Total_incapacitados)) * (cvp / 100)
                DEDUCCION_PAGADA = Conceptos("DNOM").Total
                DEDUCCION_INCAPACIDAD_PAGADA = Conceptos("SEPD").Total
                NOMINA_BRUTA = Conceptos("DPEND").Total
                NOMINA_BRUTA = nomvie / 100
            Else
                CUOTA_FIJA = mTRABAJADOR.SueldoIntegrado * (mPERIODOTrabajado.Dias + bDiaS + MesUnDia - (DiasPorIncapacidad + Total_incapacitados)) * (cvp / 100)
                DEDUCCION_PAGADA = mTRABAJADOR.SueldoIntegrado
                DEDUCCION_INCAPACIDAD_PAGADA = Conceptos("DNOM").Total
                DEDUCCION_INCAPACIDAD_PAGADA = Conceptos("SEPD").Total
                NOMINA_BRUTA = Conceptos("DPEND").Total
                NOMINA_BRUTA = nomvie / 100
            End If

            ' These two amounts are also included in the PIMSP sum below, so they are reported
            ' both separately and inside PIMSP.
            Conceptos("PROIV").Total = SueldoVestacionesxPrima
            Conceptos("PROCV").Total = CUOTA_FIJA

            Conceptos("PIMSP").Total = Prov_Imss + RRCICV + PROV_INFONAVIT + GUARDERIA + Prima_riesgo + SueldoVestacionesxPrima + PRI_VAC + CUOTA_FIJA

        Catch ex As Exception
            ' A missing concept key or an unconvertible rate lands here; the message names the
            ' routine, and no total in the collection is rolled back.
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function
    'PINFP	104	N	1	INFONAVIT PROVISION DEBITOS
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' PINFP is 5% of integrated salary times (Dias + bDiaS + MesUnDia - DAUS). This routine
        ' does not read dbPORCIMSS.
        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc
            Dim CVECTdelP As CLS_COLLECTION_CONCEPTOS
            Dim xPERIODO As CLS_PERIODO

            Dim DbERROR As Boolean

            Dim bDiaS As Integer
            Dim DiasDelMes As Integer
            Dim MesUnDia As Integer
            Dim AuSuNOI As Single


            Dim llPro As Boolean
            Dim dr As DataRow

            Dim Vacaciones As Double
            Dim PrimaVacacional As Double
            Dim PrimaDominical As Double
            Dim PrimaKm As Double
            Dim PrimaDespensa As Double
            Dim PrimaAntiguedad As Double
            Dim Subsidio As Double
            Dim Prestamos As Double
            Dim RepartoUtilidades As Double
            Dim s As Single
            Dim llVac As Boolean

            Dim EMPLEADOS As Double
            'DATOS PERSONALES

            xTRABAJADOR = mTRABAJADOR
            CVECTdelP = mCONCEPTOS
            xPERIODO = mPERIODO

            bDiaS = IIf(Mid(xPERIODO.Categoria, 1, 1) = "S", 1, 0)

            DiasDelMes = DateTime.DaysInMonth(Year(xPERIODO.FechaInicial), Month(xPERIODO.FechaInicial))

            ' AQUI SE AVERIGUA SI ES UN DIA SOLAMENTE
            MesUnDia = 0
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim xConcepto As CLS_CONCEPTO

            Conceptos = CVECTdelP

            Dim Total_incapacitados As Integer

            ' MesUnDia becomes 1 only if FechaInicial's month has 31 days, the category starts
            ' with "Q", the period is a month end, the worker type starts with "C" and
            ' PagoConfianza is on. And evaluates every operand, so TipoTrabajador must be
            ' non-Nothing even when an earlier test fails.
            If DiasDelMes = 31 And Mid(xPERIODO.Categoria, 1, 1) = "Q" And xPERIODO.IsMesFin And Mid(xTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                MesUnDia = 1
            End If

            Dim Dias As Integer
            Dias = Conceptos("DAUS").Total
            Dim Dias_Faltas As Integer
            Dim vInfonavit As Double

            ' For example, salary 400 in a 31-day month-end "Q" period of 15 days with DAUS 2
            ' gives 400 * (15 + 0 + 1 - 2) * 0.05 = 280.
            Conceptos("PINFP").Total = xTRABAJADOR.SueldoIntegrado * (xPERIODO.Dias + bDiaS + MesUnDia - Dias) * 0.05

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    'AGUI	104	N	1	PROVISION AGUINALDO
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' AGUI prorates the year's aguinaldo days over the days paid in DNOM, SEPD and DPEND (plus
        ' MesUnDia) at the daily salary.
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim xTRABAJADOR As CLS_TRABAJADORc
            Dim xPERIODO As CLS_PERIODO
            Dim dr As DataRow()

            Dim Aguinaldo As Double

            Dim anio As Integer
            Dim de As Integer
            Conceptos = mCONCEPTOS
            xTRABAJADOR = mTRABAJADOR
            xPERIODO = mPERIODO

            Dim bDiaS As Integer
            Dim DiasDelMes As Integer
            Dim MesUnDia As Integer

            bDiaS = IIf(Mid(xPERIODO.Categoria, 1, 1) = "S", 1, 0)

            DiasDelMes = DateTime.DaysInMonth(Year(xPERIODO.FechaInicial), Month(xPERIODO.FechaInicial))

            ' AQUI SE AVERIGUA SI ES UN DIA SOLAMENTE
            MesUnDia = 0

            If DiasDelMes = 31 And Mid(xPERIODO.Categoria, 1, 1) = "Q" And xPERIODO.IsMesFin And Mid(xTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                MesUnDia = 1
            End If

            ' One is added to the AniosCumplidos result, so a worker whose result is 0 is looked
            ' up under antiguedad 1.
            anio = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' The antiguedad value is compared as a quoted literal, and the worker type is trimmed
            ' and has its quotes doubled before going into the filter.
            dr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim().Replace("'", "''") & "' AND antiguedad = '" & anio & "'")

            ' With no matching row, Aguinaldo stays 0 and AGUI is set to 0, replacing any earlier
            ' value.
            If dr.Length > 0 Then
                Dim dias_aguinaldo As Integer

                dias_aguinaldo = dr(0)("dias_aguinaldo")

                ' / is floating division, so integer days do not truncate. For example, 15
                ' aguinaldo days, 15 paid days and SueldoDiario 500 give 15 / 365 * 15 * 500 ≈
                ' 308.22.
                Aguinaldo = dias_aguinaldo / 365 * (Conceptos("DNOM").Total + _
                            Conceptos("SEPD").Total + Conceptos("DPEND").Total + MesUnDia) * mTRABAJADOR.SueldoDiario

            End If

            Conceptos("AGUI").Total = Aguinaldo
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    'PVAC	163	N	1	VALOR PROVISION VACACIONES
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' PVAC uses the same seniority lookup and day base as AGUI, taking dias_vacaciones instead
        ' of dias_aguinaldo.
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim xTRABAJADOR As CLS_TRABAJADORc
            Dim xPERIODO As CLS_PERIODO
            Dim dr As DataRow()
            Dim bDiaS As Integer
            Dim DiasDelMes As Integer
            Dim MesUnDia As Integer

            Dim OPIMSS_as_Prima_Vacacional As Double

            Dim anio As Integer
            Dim de As Integer
            Conceptos = mCONCEPTOS
            xTRABAJADOR = mTRABAJADOR
            xPERIODO = mPERIODO
            Dim Vaciones_complejo As Double

            bDiaS = IIf(Mid(xPERIODO.Categoria, 1, 1) = "S", 1, 0)

            DiasDelMes = DateTime.DaysInMonth(Year(xPERIODO.FechaInicial), Month(xPERIODO.FechaInicial))

            ' AQUI SE AVERIGUA SI ES UN DIA SOLAMENTE
            MesUnDia = 0

            If DiasDelMes = 31 And Mid(xPERIODO.Categoria, 1, 1) = "Q" And xPERIODO.IsMesFin And Mid(xTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                MesUnDia = 1
            End If
            anio = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' The filter key is built exactly as in the aguinaldo routine, so both read the same
            ' dbTIPOSINTEGRACION row for a given worker and period.
            dr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim().Replace("'", "''") & "' AND antiguedad = '" & anio & "'")

            If dr.Length > 0 Then
                Dim dias_vacaciones As Integer

                dias_vacaciones = dr(0)("dias_vacaciones")
                ' For example, 12 vacation days, 14 paid days plus MesUnDia 1, and SueldoDiario
                ' 500 give 12 * 15 * 500 / 365 ≈ 246.58. With no row, PVAC is set to 0.
                OPIMSS_as_Prima_Vacacional = dias_vacaciones / 365 * (Conceptos("DNOM").Total + Conceptos("SEPD").Total + Conceptos("DPEND").Total + MesUnDia) * mTRABAJADOR.SueldoDiario
            End If

            Conceptos("PVAC").Total = OPIMSS_as_Prima_Vacacional

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function
    'SAR	165	N	1	PROVISION SAR
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' SAR is 2% of integrated salary times (Dias + MesUnDia - DAUS). Unlike PINFP, it adds no
        ' bDiaS day for "S" periods.
        Try

            Dim xTRABAJADOR As CLS_TRABAJADORc
            Dim CVECTdelP As CLS_COLLECTION_CONCEPTOS
            Dim xPERIODO As CLS_PERIODO
            Dim SARS As Double
            Dim bDiaS As Integer
            Dim Diaspat As Double
            Dim DiasDelMes As Integer
            Dim MesUnDia As Integer
            Dim AuSuNOI As Single
            Dim llPro As Boolean
            Dim dr As DataRow

            'DATOS PERSONALES
            xTRABAJADOR = mTRABAJADOR
            CVECTdelP = mCONCEPTOS
            xPERIODO = mPERIODO


            DiasDelMes = DateTime.DaysInMonth(Year(xPERIODO.FechaInicial), Month(xPERIODO.FechaInicial))

            ' AQUI SE AVERIGUA SI ES UN DIA SOLAMENTE
            MesUnDia = 0
            If DiasDelMes = 31 And Mid(xPERIODO.Categoria, 1, 1) = "Q" And xPERIODO.IsMesFin And Mid(xTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                MesUnDia = 1
            End If

            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim xConcepto As CLS_CONCEPTO

            Conceptos = mCONCEPTOS

            Dim Total_incapacitados As Integer

            Dim Dias As Integer
            Dias = Conceptos("DAUS").Total

            ' For example, salary 400, Dias 15, MesUnDia 1 and DAUS 2 give 400 * 14 * 0.02 = 112.
            SARS = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + MesUnDia - Dias) * 0.02
            Conceptos("SAR").Total = SARS

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function
    'PROPV	171	N	1	PROVISION PRIMA VACACIONAL
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' PROPV applies the row's porcentaje_prima to the vacation amount. That amount is computed
        ' as in PVAC, except that MesUnDia is never added here.
        Try
            Dim bDiaS As Integer
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim dr As DataRow()
            Dim OPIMSS_as_Prima_Vacacional As Double
            Conceptos = mCONCEPTOS

            Dim no_uma As Double
            bDiaS = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0)

            Dim anio As Integer
            anio = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            dr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim().Replace("'", "''") & "' AND antiguedad = '" & anio & "'")

            Dim vac As Integer
            Dim prima As Double
            Dim OG As Double
            If dr.Length > 0 Then
                vac = dr(0)("dias_vacaciones")
                prima = dr(0)("porcentaje_prima")
                ' For example, 12 vacation days, DNOM + SEPD + DPEND = 15 and SueldoDiario 500
                ' give OG ≈ 246.58; a 25 percent prima yields ≈ 61.64.
                OG = ((vac / 365) * (Conceptos("DNOM").Total + Conceptos("SEPD").Total + Conceptos("DPEND").Total)) * mTRABAJADOR.SueldoDiario
                OPIMSS_as_Prima_Vacacional = (prima / 100) * OG
            End If

            Conceptos("PROPV").Total = OPIMSS_as_Prima_Vacacional
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Resets 2%SN, B2%N and BIETU, then rebuilds them in one pass over every concept. The routine
    ''' therefore gives the same result however often it runs.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cpto As CLS_CONCEPTO
            Dim CONC As String

            mCONCEPTOS("2%SN").Total = 0.0#
            mCONCEPTOS("B2%N").Total = 0.0#
            mCONCEPTOS("BIETU").Total = 0.0#
            'Recorro TODOS los conceptos del trabajador.

            For Each cpto In mCONCEPTOS
                ' The commas stop a key from matching inside a longer key.
                ' Every key in Conceptos2pSn, including the last, must end with a comma.
                CONC = cpto.Clave.Trim & ","
                ' InStr's position is combined with the Boolean tests by bitwise And, and True is
                ' -1, so the result is nonzero exactly when the key is found and the concept is a
                ' totaling "P" with a nonzero total. Spaces are removed from the list first. For
                ' example, "A1, B2," matches B2, but not B.
                If (InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & CONC) And (cpto.TipoConcepto.Trim = "P") And (cpto.Total <> 0.0#) And (cpto.Totaliza)) Then
                    mCONCEPTOS("2%SN").Total += cpto.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += cpto.Total
                End If

                ' A trailing comma is appended here, so the IETU list's last key needs none. There
                ' is no type, total or Totaliza filter, so any listed concept adds to BIETU.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & cpto.Clave.Trim & ",") Then
                    mCONCEPTOS("BIETU").Total += cpto.Total
                End If

            Next cpto

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' PERC sums totaling "P" concepts. NOGR sums "P" concepts whose trimmed class is exactly
        ' "AJUSTE", whether or not they totalize. Both are reset first.
        Try
            Dim cpto As CLS_CONCEPTO
            mCONCEPTOS("PERC").Total = 0.0#
            mCONCEPTOS("NOGR").Total = 0.0#
            For Each cpto In mCONCEPTOS
                If (cpto.TipoConcepto.Trim = "P") And (cpto.Totaliza) Then
                    mCONCEPTOS("PERC").Total += cpto.Total
                End If
                If (cpto.TipoConcepto.Trim = "P") And (cpto.ClaseCon.Trim = "AJUSTE") Then
                    mCONCEPTOS("NOGR").Total += cpto.Total
                End If
            Next cpto
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' DEDU is reset, then accumulates every "D" concept with Totaliza set.
        Try
            Dim cpto As CLS_CONCEPTO
            mCONCEPTOS("DEDU").Total = 0.0#
            For Each cpto In mCONCEPTOS
                If (cpto.TipoConcepto.Trim = "D") And (cpto.Totaliza) Then
                    mCONCEPTOS("DEDU").Total += cpto.Total
                End If
            Next cpto
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The net is PERC - DEDU, so both must already hold this period's values when this runs.
        Try

            Dim diferencia As Double
            Dim SobreGiro As Double
            Dim mCVECTdelP As CLS_COLLECTION_CONCEPTOS
            Dim xTRABAJADOR As CLS_TRABAJADORc
            Dim xperiodo As CLS_PERIODO
            mCVECTdelP = mCONCEPTOS
            xTRABAJADOR = mTRABAJADOR
            xperiodo = mPERIODO

            diferencia = mCVECTdelP("PERC").Total - mCVECTdelP("DEDU").Total
            ' When DEDU is nonzero, the net is passed to CreaSobreGiro with the worker, the
            ' sequence and the period key. SGIRO becomes the size of a negative net; for example,
            ' PERC 1000 and DEDU 1200 give 200. When DEDU is 0, SGIRO keeps whatever it held.
            If mCVECTdelP("DEDU").Total <> 0.0# Then
                CLS_CONCEPTO.CreaSobreGiro(xTRABAJADOR.Clave.Trim, _
                                       xperiodo.SecuenciaActual, diferencia, _
                                       xperiodo.Clave.Trim)
                If diferencia < 0 Then
                    SobreGiro = diferencia * -1
                    mCVECTdelP("SGIRO").Total = SobreGiro
                Else
                    mCVECTdelP("SGIRO").Total = 0
                End If
            End If

            ' A captured SGIRO overrides the computed one with Cap1, even when Cap1 is 0.
            If mCVECTdelP("SGIRO").Capturado = True Then
                mCVECTdelP("SGIRO").Total = mCVECTdelP("SGIRO").Cap1
            End If

            mCVECTdelP("CHEQ").Total = 0.0#
            mCVECTdelP("TOTA").Total = 0.0#
            mCVECTdelP("TARJ").Total = 0.0#

            ' Exactly one of TARJ, CHEQ or TOTA receives the net, matched case-insensitively after
            ' trimming. Any other payment type leaves all three at 0, and a negative net is
            ' written as it is.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                mCVECTdelP("TARJ").Total = diferencia
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCVECTdelP("CHEQ").Total = diferencia
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                mCVECTdelP("TOTA").Total = diferencia
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Zeroes the three payment outputs that c_CHEQ_NOMINA_ELECTRONICA2_ would otherwise fill.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("CHEQ").Total = 0.0#
            mCONCEPTOS("TOTA").Total = 0.0#
            mCONCEPTOS("TARJ").Total = 0.0#
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Adds the concept's taxable part (Total - Exento) to PGR1, PGR2 or PGR3 for Reglamento 80, 86
    ''' or 79; any other value adds nothing. It accumulates, so each concept must be passed only
    ''' once per calculation.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Select Case mCONCEPTO.Reglamento
                Case 80 'ART. 80 % FOME
                    mCONCEPTOS("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86 'ART. 86 % PRIMA DE ANTIGUEDAD
                    mCONCEPTOS("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79 'ART. 79 % LEY 100
                    mCONCEPTOS("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' For "P" concepts whose total is 0, a captured concept takes the first nonzero of Cap1, Cap2
    ''' and Cap3. Every such concept then gets Exento 0, and Gravado equal to its Total only when
    ''' ClaseCon is exactly "NORMAL", compared without trimming.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                         ByVal Operacion As String)
        Try
            Dim Concepto As CLS_CONCEPTO
            For Each Concepto In mCONCEPTOS
                If Concepto.TipoConcepto.Trim.ToUpper = "P" And Concepto.Total = 0 Then
                    If Concepto.Capturado Then
                        If Concepto.Cap1 <> 0 Then
                            Concepto.Total = Concepto.Cap1
                        ElseIf Concepto.Cap2 <> 0 Then
                            Concepto.Total = Concepto.Cap2
                        ElseIf Concepto.Cap3 <> 0 Then
                            Concepto.Total = Concepto.Cap3
                        Else
                            Concepto.Total = 0
                        End If
                    End If
                    Concepto.Exento = 0
                    ' A concept that was not captured reaches here with Total 0, so Gravado is 0
                    ' whatever its class.
                    Concepto.Gravado = IIf(Concepto.ClaseCon = "NORMAL", Concepto.Total, 0)
                End If
            Next Concepto
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub
End Class
