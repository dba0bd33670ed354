' Computes one worker's day counts and employer provisions for a payroll period, reading and
' writing the Total of concept entries in a collection keyed by code. The day concepts (DVIG,
' DAUS, DINCAP, DPE, DDESC) come from captured values, worker properties or absence rows. The
' IMSS, INFONAVIT, SAR, aguinaldo and vacation provisions then read the DAUS, DINCAP, DNOM and
' DPEND Totals, so those must already be filled. Several provisions add one day in the
' end-of-month quincena of a 31-day month for worker types starting with "C" when PagoConfianza is
' set. Each method catches its own exceptions and shows them in a message box instead of
' rethrowing.
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports MINETRA.V5.ASISTENTE.MOD_GLOBAL
Imports MINETRA.V5.LOGIC
Imports MINETRA.V5
Imports System.Data
Imports LORVAVEX.ESPIRIT.MOD_ASISTENCIA_DIARIA
Imports LORVAVEX.ESPIRIT.MOD_TABLAS_RESPALDO

Imports MINETRA.V5.CORESOLUCIONES




Partial Public Class CLS_CRYSTAL_VTA
    Implements I_FORMULARIO


    ''' <summary>
    ''' Sets DVIG to the days worked less the days credited as vacation, with a quincena override
    ''' and a floor of 0. For example, DiasTrabajados 15 with DVAC 3 and DIASC and DPXP 0 gives 12,
    ''' while DVAC 20 would give -5 and be clamped to 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Dim concepto As CLS_CONCEPTO
        Dim trabajador As CLS_TRABAJADORc
        Dim mes As Integer
        Dim año As Integer
        Dim periodo As CLS_PERIODO
        Dim conceptos As CLS_COLLECTION_CONCEPTOS

        Dim DiasVacAcred As Double
        Dim DiasNoLabFalIncAcred As Double
        Dim diasnolabfal As Double
        Dim diasnolab As Double
        Try

            trabajador = mTRABAJADOR
            periodo = mPERIODO
            conceptos = mCONCEPTOS


            ' A captured DVIG takes Cap1 as is and returns at once, so the clamp below never
            ' applies to a captured value.
            If conceptos("DVIG").Capturado Then
                conceptos("DVIG").Total = conceptos("DVIG").Cap1
                Return Nothing
            End If
            ' Vacation, DIASC and DPXP days are subtracted from the days worked.
            DiasVacAcred = conceptos("DVAC").Total + conceptos("DIASC").Total + conceptos("DPXP").Total
            ' These five absence concepts are summed only to test the quincena override below.
            DiasNoLabFalIncAcred = conceptos("DIASF").Total + conceptos("DIASO").Total + conceptos("DIASP").Total + conceptos("DIASR").Total + conceptos("DIASS").Total


            conceptos("DVIG").Total = trabajador.DiasTrabajados - DiasVacAcred
            If gPARAMS02.PagoVigencia = "NO" Then
                ' Applies only in quincena periods (category starting with "Q"). For example, 15
                ' days worked with DIASF 10 and DIASO 6 gives 16 > 15, so DVIG becomes the full 15
                ' and the vacation subtraction is discarded.
                If Mid(periodo.Categoria, 1, 1) = "Q" And DiasNoLabFalIncAcred > trabajador.DiasTrabajados Then
                    conceptos("DVIG").Total = trabajador.DiasTrabajados
                End If
            End If

            ' The floor keeps a large vacation credit from producing negative validity days.
            If conceptos("DVIG").Total < 0 Then conceptos("DVIG").Total = 0

        Catch ex As Exception
            ' The message carries the worker key so the failing worker can be identified.
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" + trabajador.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives seventh-day pay from the Totals of DNOM and DVIG, so it must run after
    ''' c_DVIG_DiasTrabajados. It also rewrites DAUS as a side effect.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Dim trabajador As CLS_TRABAJADORc


        Dim mes As Integer
        Dim año As Integer
        Dim periodo As CLS_PERIODO
        Dim conceptos As CLS_COLLECTION_CONCEPTOS


        Try

            trabajador = mTRABAJADOR
            periodo = mPERIODO
            conceptos = mCONCEPTOS


            If gPARAMS02.PagoVigencia = "NO" Then
                Dim PAGODIA = (conceptos("DNOM").Total / 6)
            Else
                Dim PAGODIA = (conceptos("DVIG").Total / 6)
            End If

            ' Cap1 keeps the nominal share and Total keeps the validity share. For example, DVIG
            ' 12 gives a SEPD Total of 2.
            conceptos("SEPD").Cap1 = conceptos("DNOM").Total / 6
            conceptos("SEPD").Total = conceptos("DVIG").Total / 6

            ' In 7-day periods both values are zeroed, so no seventh day is provisioned there.
            If periodo.Dias = 7 Then
                conceptos("SEPD").Cap1 = 0
                conceptos("SEPD").Total = 0
            End If

            ' With PagoVigencia "NO", DAUS becomes the sum of eight absence and incapacity
            ' concepts; otherwise it is fixed at 7. c_DAUS_DiasAusentismos overwrites DAUS, so
            ' whichever of the two runs last decides its value.
            If gPARAMS02.PagoVigencia = "NO" Then
                conceptos("DAUS").Total = conceptos("DIASF").Total + conceptos("DINCAP").Total + conceptos("DIASM").Total + conceptos("DIAST").Total + conceptos("DIASO").Total + conceptos("DIASP").Total + conceptos("DIASR").Total + conceptos("DIASS").Total
            Else
                conceptos("DAUS").Total = 7
            End If


        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" + trabajador.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills DAUS from a capture or, failing that, from the worker's absence days.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim trabajador = mTRABAJADOR

            ' A nonzero Cap1 wins even when the concept is not flagged as captured, and a captured
            ' Cap1 of 0 also wins. Only an uncaptured 0 falls through to the worker value.
            If mconceptos("DAUS").Cap1 <> 0 Or mconceptos("DAUS").Capturado Then
                mconceptos("DAUS").Total = mconceptos("DAUS").Cap1
            Else
                mconceptos("DAUS").Total = trabajador.DiasAusentismo
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the worker's absence rows of type 'PE' dated within the period, both ends inclusive.
    ''' Each row counts as one, whatever it represents.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS
            Dim trabajador As CLS_TRABAJADORc
            Dim periodo As CLS_PERIODO
            Dim dt As DataTable
            Dim condicion As String
            Dim incapacidades As Integer
            Dim fecha As Date
            Dim fecha2 As Date
            Dim faltas As Integer
            trabajador = mTRABAJADOR
            conceptos = mCONCEPTOS
            periodo = mPERIODO
            dt = trabajador.GetAusentismos
            ' When GetAusentismos returns Nothing, the counter keeps its Integer default of 0 and
            ' DPE is set to 0.
            If Not dt Is Nothing Then
                ' Dates go month-first inside # delimiters, the date literal form of
                ' DataTable.Select filter expressions.
                condicion = "(fecha_ausentismo>=#" + Format(periodo.FechaInicial, "MM/dd/yyyy") + "#) " + _
                    "AND (fecha_ausentismo<=#" + Format(periodo.FechaFinal, "MM/dd/yyyy") + "#) " + _
                    "AND (tipo_ausentismo IN ('PE'))"
                incapacidades = dt.Select(condicion).Length
            End If
            conceptos("DPE").Total = incapacidades

        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's rest days straight into DDESC with no capture override.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            mCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills DINCAP by the same capture-first rule as DAUS, falling back to the worker's incapacity
    ''' days.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            If mconceptos("DINCAP").Cap1 <> 0 Or mconceptos("DINCAP").Capturado Then
                mconceptos("DINCAP").Total = mconceptos("DINCAP").Cap1
            Else
                mconceptos("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the employer IMSS provision from eight components, all rate-times-days products. It
    ''' stores the total in PIMSP and two of the components in PROIV and PROCV. DAUS and DINCAP must
    ''' already hold their final values.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim dr As DataRow
            Dim drs() As DataRow
            Dim sueldo_base_p As Double
            Dim umaxtres As Double
            Dim exce As Double
            Dim enfgmv_p As Double
            Dim enfgse_p As Double
            Dim invvid_p As Double
            Dim guarder_p As Double
            Dim ivs_p As Double
            Dim cv_p As Double
            Dim ivs_trab As Double
            Dim prima_ivs As Double
            Dim cv_t As Double
            Dim apinf As Double
            Dim dias As Integer
            Dim dias_mes As Integer
            Dim faltas As Integer
            Dim faltas2 As Integer
            Dim prestaciones As CLS_CONCEPTO
            Dim conceptos As CLS_COLLECTION_CONCEPTOS
            Dim sueldo As Double
            Dim Prima_Riesgo As Double
            Dim periodo As CLS_PERIODO
            Dim trabajador As CLS_TRABAJADORc

            Dim c_enf_imss As Double
            Dim c_inv_vid As Double
            Dim c_ret As Double
            Dim c_ces_vej As Double
            Dim c_riesg As Double
            Dim c_ivs As Double
            Dim c_ace_ivs As Double
            Dim c_guard As Double

            Dim PRESTACIONES_ As CLS_COLLECTION_CONCEPTOS




            Dim cs_enf_imss As Double
            Dim cs_inv_vid As Double
            Dim cs_ret As Double
            Dim cs_ces_vej As Double
            Dim cs_riesg As Double
            Dim cs_ivs As Double
            Dim cs_ace_ivs As Double
            Dim cs_guard As Double



            periodo = mPERIODO
            conceptos = mCONCEPTOS
            trabajador = mTRABAJADOR

            ' The base is the daily UMA when the concept's AplicaUma is "SI", otherwise the
            ' minimum wage. It is scaled to 25 times as the wage cap and 3 times as the excess
            ' threshold.
            sueldo_base_p = IIf(conceptos("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            umaxtres = sueldo_base_p * 25
            exce = sueldo_base_p * 3
            dias_mes = Date.DaysInMonth(Year(periodo.FechaInicial), Month(periodo.FechaInicial))

            ' This counter stays 0 here, so every day count below is the period days less the
            ' absence terms.
            Dim SumaDiasPagadosPagoooo As Integer = 0


            ' Picks the most recent rate row dated up to the period's final date. If no row
            ' matches, every rate stays 0 and all IMSS provisions come out 0.
            drs = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
            If drs.Length > 0 Then
                dr = drs(0)
                enfgmv_p = dr("cfp")        'Cuota fija Patrón
                enfgse_p = dr("cpp")        'Cuota Patrón
                invvid_p = dr("pdp")            'Prestac. Dinero Patrón
                cv_p = dr("crpp")       'Cesantía Vejez Patrón
                ivs_p = dr("ivp")       'Invalidez y Vida Patrón
                guarder_p = dr("guard")
                ivs_trab = dr("ivst")
                ' Only these three columns fall back to 0 on DBNull. A DBNull in any other rate
                ' column fails the assignment to Double and ends in the catch.
                prima_ivs = (IIf(Not IsDBNull(dr("retiro")), dr("retiro"), 0))
                cv_t = (IIf(Not IsDBNull(dr("cvp")), dr("cvp"), 0))
                apinf = (IIf(Not IsDBNull(dr("APINF")), dr("APINF"), 0))
            End If


            ' Separates non-incapacity absences from incapacity days. For example, DAUS 5 with
            ' DINCAP 2 gives dias_imss 3 and dias_imss_inc 2.
            Dim dias_imss As Integer = mCONCEPTOS("DAUS").Total - mCONCEPTOS("DINCAP").Total
            Dim dias_imss_inc As Integer = mCONCEPTOS("DINCAP").Total

            ' The worker's risk premium comes from the first matching employer-registration row;
            ' with no row it is 0 and c_riesg becomes 0.
            drs = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If drs.Length > 0 Then
                dr = drs(0)
                Prima_Riesgo = dr("RIESGO_TRABAJO")
            Else
                Prima_Riesgo = 0
            End If


            ' The fixed-fee and the next three components drop only incapacity days. With base
            ' 100, 15 period days and 2 incapacity days, this uses 100 × 13 × cfp/100.
            c_enf_imss = (sueldo_base_p * (periodo.Dias + SumaDiasPagadosPagoooo - dias_imss_inc)) * (enfgmv_p / 100)
            ' Only the part of the integrated wage above 3 times the base pays the cpp rate. With
            ' base 100 and a wage of 400, the excess is 100 per day.
            If mTRABAJADOR.SueldoIntegrado > exce Then
                c_inv_vid = ((mTRABAJADOR.SueldoIntegrado - exce) * (periodo.Dias + SumaDiasPagadosPagoooo - dias_imss_inc)) * (enfgse_p / 100)
            Else
                c_inv_vid = 0
            End If
            c_ret = (mTRABAJADOR.SueldoIntegrado * (periodo.Dias + SumaDiasPagadosPagoooo - dias_imss_inc)) * (invvid_p / 100)
            c_ces_vej = (mTRABAJADOR.SueldoIntegrado * (periodo.Dias + SumaDiasPagadosPagoooo - dias_imss_inc)) * (cv_p / 100)
            ' The risk, IVS, daycare and CV components drop both incapacity and other absence
            ' days. With 15 period days, 2 incapacity days and 3 absence days, that leaves 10.
            c_riesg = (mTRABAJADOR.SueldoIntegrado * ((periodo.Dias + SumaDiasPagadosPagoooo) - (dias_imss_inc + dias_imss))) * (Prima_Riesgo / 100)
            ' At or above 25 times the base, the wage is replaced by the base times the ivst
            ' column, so the contribution stops growing with salary.
            If mTRABAJADOR.SueldoIntegrado >= umaxtres Then
                c_ivs = ((sueldo_base_p * ivs_trab) * (periodo.Dias - (dias_imss_inc + dias_imss))) * (ivs_p / 100)
            Else

                c_ivs = (mTRABAJADOR.SueldoIntegrado * (periodo.Dias + SumaDiasPagadosPagoooo - (dias_imss_inc + dias_imss))) * (ivs_p / 100)
            End If
            c_guard = (mTRABAJADOR.SueldoIntegrado * (periodo.Dias + SumaDiasPagadosPagoooo - (dias_imss_inc + dias_imss))) * (guarder_p / 100)

            Dim SUBSIDIODUOO As Double

            ' The same cap decides the wage used for cesantía and vejez with the cvp rate.
            If mTRABAJADOR.SueldoIntegrado >= umaxtres Then
                c_ace_ivs = ((sueldo_base_p * ivs_trab) * (periodo.Dias + SumaDiasPagadosPagoooo - (dias_imss_inc + dias_imss))) * (cv_t / 100)
                cs_ace_ivs = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DPEND").Total * (apinf / 100)
            Else
                c_ace_ivs = (mTRABAJADOR.SueldoIntegrado * (periodo.Dias + SumaDiasPagadosPagoooo - (dias_imss_inc + dias_imss))) * (cv_t / 100)
                cs_ace_ivs = mTRABAJADOR.SueldoIntegrado * (mCONCEPTOS("DNOM").Total + mCONCEPTOS("DPEND").Total) * (apinf / 100)
            End If


            ' PROIV and PROCV keep their components separately, and those same amounts are also
            ' added into the PIMSP total.
            mCONCEPTOS("PROIV").Total = c_ivs

            'Cesantia en edad avanzada y vejez
            mCONCEPTOS("PROCV").Total = c_ace_ivs

            'parche temporal
            mCONCEPTOS("PIMSP").Total = c_enf_imss + c_inv_vid + c_ret + c_ces_vej + c_riesg + c_ivs + c_guard + c_ace_ivs


        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " + ex.Message)


        End Try
    End Function

    ''' <summary>
    ''' Provisions 5% of the integrated wage over the paid days less DAUS. For example, a wage of
    ''' 500, 15 days, one extra day and DAUS 2 give 500 × 14 × 0.05 = 350.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim trabajador As CLS_TRABAJADORc
            Dim periodo As CLS_PERIODO
            Dim conceptos As CLS_COLLECTION_CONCEPTOS
            Dim dias As Integer
            Dim dias_mes As Integer
            Dim dias_imss As Integer


            Dim provisionimssparche As Double

            trabajador = mTRABAJADOR
            conceptos = mCONCEPTOS
            periodo = mPERIODO


            dias_mes = Date.DaysInMonth(Year(periodo.FechaInicial), Month(periodo.FechaInicial))


            Dim SumaDiasquinceneApagoo As Integer = 0
            ' Adds one day only in the end-of-month quincena of a 31-day month, for worker types
            ' starting with "C", when PagoConfianza is set.
            If dias_mes = 31 And Mid(periodo.Categoria, 1, 1) = "Q" And periodo.IsMesFin And Mid(trabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                SumaDiasquinceneApagoo = 1
            End If



            ' DAUS is subtracted whole, incapacity included. The result is not clamped, so a DAUS
            ' larger than the paid days makes the provision negative.
            dias_imss = conceptos("DAUS").Total
            conceptos("PINFP").Total = trabajador.SueldoIntegrado * (periodo.Dias + SumaDiasquinceneApagoo - dias_imss) * 0.05


        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Accrues the aguinaldo share of the nominal and pending days, without the extra end-of-month
    ''' day.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS
            Dim drs() As DataRow
            Dim antiguedad As Integer
            Dim clave As String = ""
            Dim dias As Double

            conceptos = mCONCEPTOS

            ' Seniority is completed years plus one, so a hire in December with a period ending
            ' the next January gives 1. The result must match an antiguedad row exactly, or the
            ' provision stays 0.
            antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' The seniority is compared as a quoted value, and the first matching row for the
            ' worker type supplies the day entitlement.
            drs = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If drs.Length > 0 Then
                ' Entitled days over 365 are applied to the DNOM plus DPEND days at the daily
                ' wage. For example, 15 days, DNOM 15 and a wage of 300 give 15/365 × 15 × 300 ≈
                ' 184.93.
                dias = CInt(drs(0)("dias_aguinaldo")) / 365 * (conceptos("DNOM").Total + conceptos("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            conceptos("PROAG").Total = dias

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the same aguinaldo accrual as c_PROAG_PROVISION_AGUINALDO_ but adds the
    ''' end-of-month day for qualifying workers, and writes the result to AGUI.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS
            Dim trabajador As CLS_TRABAJADORc
            Dim periodo As CLS_PERIODO
            Dim drs() As DataRow
            Dim antiguedad As Integer
            Dim clave As String = ""
            Dim dias As Double

            conceptos = mCONCEPTOS
            trabajador = mTRABAJADOR
            periodo = mPERIODO

            Dim SumaDiasquinceneApagoo As Integer = 0
            Dim dias_mes As Integer = Date.DaysInMonth(Year(periodo.FechaInicial), Month(periodo.FechaInicial))
            If dias_mes = 31 And Mid(periodo.Categoria, 1, 1) = "Q" And periodo.IsMesFin And Mid(trabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                SumaDiasquinceneApagoo = 1 'AUMENTARLE A LOS CONFIANZAS A LA QUINCENA DE FIN DE MES 
            End If

            antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            drs = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If drs.Length > 0 Then
                ' With the extra day, the example above becomes 15/365 × 16 × 300 ≈ 197.26. With
                ' no matching integration row, AGUI is set to 0.
                dias = CInt(drs(0)("dias_aguinaldo")) / 365 * (conceptos("DNOM").Total + conceptos("DPEND").Total + SumaDiasquinceneApagoo) * mTRABAJADOR.SueldoDiario
            End If
            conceptos("AGUI").Total = dias

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Accrues vacation pay the same way, using the dias_vacaciones column and the extra
    ''' end-of-month day.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS
            Dim trabajador As CLS_TRABAJADORc
            Dim periodo As CLS_PERIODO
            Dim drs() As DataRow
            Dim antiguedad As Integer
            Dim clave As String = ""
            Dim dias As Double

            conceptos = mCONCEPTOS
            trabajador = mTRABAJADOR
            periodo = mPERIODO

            Dim SumaDiasquinceneApagoo As Integer = 0
            Dim dias_mes As Integer = Date.DaysInMonth(Year(periodo.FechaInicial), Month(periodo.FechaInicial))
            If dias_mes = 31 And Mid(periodo.Categoria, 1, 1) = "Q" And periodo.IsMesFin And Mid(trabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                SumaDiasquinceneApagoo = 1
            End If

            antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            drs = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If drs.Length > 0 Then
                ' For example, 12 vacation days, DNOM 15, no extra day and a wage of 300 give
                ' 12/365 × 15 × 300 ≈ 147.95. With no matching row, PVAC is set to 0.
                dias = CInt(drs(0)("dias_vacaciones")) / 365 * (conceptos("DNOM").Total + conceptos("DPEND").Total + SumaDiasquinceneApagoo) * mTRABAJADOR.SueldoDiario
            End If
            conceptos("PVAC").Total = dias

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " + ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Accrues the vacation premium: the vacation accrual times the row's porcentaje_prima, without
    ''' the extra end-of-month day.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS
            Dim drs() As DataRow
            Dim antiguedad As Integer
            Dim clave As String = ""
            Dim dias As Double

            conceptos = mCONCEPTOS
            antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            drs = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If drs.Length > 0 Then
                Dim diasVacaciones_ As Integer = drs(0)("dias_vacaciones")
                Dim porcentajevacaciones As Double = drs(0)("porcentaje_prima")

                ' For example, 12 vacation days, 15 days, a wage of 300 and a 25% premium give
                ' 12/365 × 15 × 300 × 0.25 ≈ 36.99.
                dias = (diasVacaciones_ / 365) * (conceptos("DNOM").Total + conceptos("DPEND").Total) * mTRABAJADOR.SueldoDiario * (porcentajevacaciones / 100)
            End If
            conceptos("PROPV").Total = dias


        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " + ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Provisions 2% of the integrated wage over the paid days less DAUS, using the same extra-day
    ''' rule as INFONAVIT. For example, a wage of 500, 15 days and DAUS 0 give 150.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim trabajador As CLS_TRABAJADORc
            Dim periodo As CLS_PERIODO
            Dim conceptos As CLS_COLLECTION_CONCEPTOS
            Dim dias As Integer
            Dim dias_mes As Integer
            Dim dias_imss As Integer
            Dim provision As Double

            trabajador = mTRABAJADOR
            conceptos = mCONCEPTOS
            periodo = mPERIODO


            dias_mes = Date.DaysInMonth(Year(periodo.FechaInicial), Month(periodo.FechaInicial))

            Dim SumaDiasPagadosPagoooo As Integer = 0

            If dias_mes = 31 And Mid(periodo.Categoria, 1, 1) = "Q" And periodo.IsMesFin And Mid(trabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                SumaDiasPagadosPagoooo = 1
            End If

            dias_imss = conceptos("DAUS").Total
            ' As in INFONAVIT, the result is not clamped, so a DAUS above the paid days makes it
            ' negative.
            provision = mTRABAJADOR.SueldoIntegrado * (periodo.Dias + SumaDiasPagadosPagoooo - dias_imss) * 0.02
            conceptos("SAR").Total = provision

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets AYDE to a fixed 210 only for active "SAB" workers of company "003" and branch "043".
    ''' Everyone else keeps whatever AYDE Total was already there.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS
            Dim trabajador As CLS_TRABAJADORc
            Dim periodo As CLS_PERIODO

            conceptos = mCONCEPTOS
            trabajador = mTRABAJADOR
            periodo = mPERIODO

            If trabajador.Activo = True Then
                If trabajador.TipoTrabajador.Trim = "SAB" Then
                    If trabajador.ClaveCompania.Trim = "003" And trabajador.ClaveSucursal.Trim = "043" Then
                        conceptos("AYDE").Total = 210
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " + ex.Message)
        End Try

    End Function

#Region "Percepciones"

    ''' <summary>
    ''' Rebuilds the PERC and NOGR totals from every concept in the collection, so it must run after
    ''' all perceptions are computed.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim concepto As CLS_CONCEPTO

        Try
            ' Both totals are reset first because the loop only adds to them; without the reset, a
            ' second run would double them.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0

            For Each concepto In mCONCEPTOS
                ' PERC takes perceptions flagged Totaliza, and NOGR takes perceptions of class
                ' AJUSTE. The two tests are independent, so a concept that meets both is added to
                ' each sum.
                If concepto.TipoConcepto.Trim = "P" And concepto.Totaliza = True Then
                    mCONCEPTOS("PERC").Total += concepto.Total
                End If
                If concepto.TipoConcepto.Trim = "P" And concepto.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += concepto.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " + ex.Message)
        End Try
    End Function

#End Region


End Class
