' Computes payroll totals and employer provisions for one worker in one period. Each method takes
' the worker, the period and the worker's concept collection. It reads concept Totals, the global
' parameters in gPARAMS02 and shared DataTables, and writes its results into other concepts' Total
' by key. The collection is the only state passed between methods, so c_CHEQ_NOMINA_ELECTRONICA2_
' must run after the methods that fill PERC and DEDU. Every method catches any exception and shows
' it in a MessageBox headed by its name instead of rethrowing, so concepts written before the
' failure keep their new values and later ones keep their old ones.
Imports System.Math
Partial Public Class CLS_DISENO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Splits the EXEN total into a part scaled by gPARAMS02.FactorSubcidio, read as a percent, and
    ''' the remainder. For example, EXEN 1000 with factor 30 gives EXDED 300 and EXNDE 700.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Descripcion 
        Try
            With mCONCEPTOS
                'Factor de Subsidio 100%
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim mfactor As Double = gPARAMS02.FactorSubcidio / 100
                    Dim mexcentenodeduc As Double
                    Dim mexcedentededuc As Double
                    mexcedentededuc = (.Item("EXEN").Total * mfactor)
                    ' The two parts always add back up to EXEN, whatever the factor, because the
                    ' second is computed as the remainder.
                    mexcentenodeduc = .Item("EXEN").Total - mexcedentededuc
                    .Item("EXDED").Total = mexcedentededuc
                    .Item("EXNDE").Total = mexcentenodeduc
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " + ex.Message)
        End Try
    End Function
    Public Function c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Descripcion 
        Try
            ' Passes the same three arguments on unchanged; this wrapper only adds the MessageBox
            ' error report.
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds several contribution amounts from a day count, a salary base and a rate, then stores
    ''' three of them individually and their sum in PIMSP. Rates come from the latest dbPORCIMSS row
    ''' and the risk rate from the worker's row in gdtREgPATRONALES; a missing row leaves those
    ''' rates at 0, and the parts built on them become 0.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Descripcion 
        Try
            With mPERIODO
                With mCONCEPTOS
                    ' AplicaUma is read from the PIMSP concept itself, the same concept this
                    ' method overwrites at the end. IIf evaluates both parameter values before
                    ' choosing one.
                    Dim mUMA As Double = IIf(.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' These two thresholds are 25 and 3 times the chosen daily base. With mUMA 100
                    ' they are 2500 and 300.
                    Dim mtres_vsmv As Double = mUMA * 25
                    Dim mdos_vsmv As Double = mUMA * 3
                    Dim mtasa_enfermedad_maternidad_prestaciones As Double
                    Dim mtasa_pensionado_invalidez_vida As Double
                    Dim mtasa_pensionado_cesantia_vejez As Double
                    Dim mtasa_pensionado_guarderia As Double
                    Dim mtasa_pensionado_desempleo As Double
                    Dim mactividad_pensionado As Double
                    Dim mtasa_patron_invalidez_vida As Double
                    Dim mtasa_patron_invalidez_vida_topada As Double
                    Dim mtasa_patron_retiro As Double
                    Dim mtasa_patron_cesantia_vejez_s_topada As Double
                    Dim mcuota_aportaciones_patronales_patron As Double
                    Dim mriesgo_de_trabajo_patron As Double
                    ' Adds one extra day to every day count below when the period's Categoria
                    ' starts with "S".
                    Dim mfactorSBC As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0)

                    Dim dias_mes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    ' Unlike the other provision methods, this one never sets this flag, so it
                    ' stays 0 and adds nothing to the day counts below.
                    Dim mTieneConfianzaVacacionesLegales As Integer = 0
                    Dim mRow As DataRow
                    'buscando las tasas en la tabla
                    Dim mRows2() As DataRow = dbPORCIMSS.Select("FECHA<='" + CStr(mPERIODO.FechaFinal) + "'", "FECHA DESC")
                    If mRows2.Length > 0 Then
                        mRow = mRows2(0)
                        mtasa_enfermedad_maternidad_prestaciones = mRow.Item("cfp")
                        mtasa_pensionado_invalidez_vida = mRow.Item("cpp")
                        mtasa_pensionado_cesantia_vejez = mRow.Item("pdp")
                        mtasa_pensionado_guarderia = mRow.Item("crpp")
                        mtasa_patron_invalidez_vida = mRow.Item("ivp")
                        mtasa_patron_invalidez_vida_topada = mRow.Item("ivt")
                        mtasa_patron_retiro = mRow.Item("guard")
                        mtasa_patron_cesantia_vejez_s_topada = mRow.Item("ivst")
                        ' Only retiro, cvp and APINF fall back to 0 on DBNull. The other columns
                        ' are assigned directly, so a DBNull there throws and goes to the Catch.
                        mtasa_pensionado_desempleo = IIf(Not IsDBNull(mRow.Item("retiro")), mRow.Item("retiro"), 0)
                        mcuota_aportaciones_patronales_patron = IIf(Not IsDBNull(mRow.Item("cvp")), mRow.Item("cvp"), 0)
                        mactividad_pensionado = IIf(Not IsDBNull(mRow.Item("APINF")), mRow.Item("APINF"), 0)
                    End If
                    ' Days absent for reasons other than incapacity. The day counts that subtract
                    ' incapacitated plus these days therefore subtract the whole DAUS total.
                    Dim mdiasApagarPendientes As Integer = .Item("DAUS").Total - .Item("DINCAP").Total
                    Dim mdiasIncapacitados As Integer = .Item("DINCAP").Total

                    '' aqui encuentra tasa de los patrones
                    Dim mRows() As DataRow = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" + mTRABAJADOR.Clave + "'")
                    If mRows.Length > 0 Then
                        mRow = mRows(0)
                        mriesgo_de_trabajo_patron = mRow.Item("RIESGO_TRABAJO")
                    Else
                        mriesgo_de_trabajo_patron = 0
                    End If
                    'calculos
                    Dim mprovision_enfermedad_maternidad_especie As Double = mUMA * (mPERIODO.Dias + mfactorSBC + mTieneConfianzaVacacionesLegales - mdiasIncapacitados) * (mtasa_enfermedad_maternidad_prestaciones / 100)
                    Dim mprovision_enfermedad_maternidad_prestaciones As Double
                    ' Only the part of SueldoIntegrado above 3 times mUMA is charged.
                    ' SueldoIntegrado 450 with mUMA 100 charges 150 per day at the cpp rate.
                    If mTRABAJADOR.SueldoIntegrado > mdos_vsmv Then
                        mprovision_enfermedad_maternidad_prestaciones = (mTRABAJADOR.SueldoIntegrado - mdos_vsmv) * (mPERIODO.Dias + mfactorSBC + mTieneConfianzaVacacionesLegales - mdiasIncapacitados) * (mtasa_pensionado_invalidez_vida / 100)
                    Else
                        mprovision_enfermedad_maternidad_prestaciones = 0
                    End If
                    Dim mprovision_invalidez_vida_pensionado As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + mfactorSBC + mTieneConfianzaVacacionesLegales - mdiasIncapacitados) * (mtasa_pensionado_cesantia_vejez / 100)
                    Dim mprovision_retiro As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + mfactorSBC + mTieneConfianzaVacacionesLegales - mdiasIncapacitados) * (mtasa_pensionado_guarderia / 100)
                    ' From here on the day counts subtract incapacitated plus pending days, which
                    ' is the full DAUS.
                    Dim mriesgo_trabajo_pensionado As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + mfactorSBC + mTieneConfianzaVacacionesLegales - (mdiasIncapacitados + mdiasApagarPendientes)) * (mriesgo_de_trabajo_patron / 100)
                    Dim mprovision_invalidez_vida_patron As Double
                    Dim mprovision_invalidez_vida_patron_topada As Double
                    ' At or above 25 times mUMA, the salary base is replaced by mUMA times the
                    ' ivst rate value. Below that threshold, SueldoIntegrado is the base. The ivp
                    ' rate and the ivt rate each produce their own amount.
                    If mTRABAJADOR.SueldoIntegrado >= mtres_vsmv Then
                        ' This branch leaves the always-zero flag out of the day count; the branch
                        ' below includes it, which gives the same count.
                        mprovision_invalidez_vida_patron = mUMA * mtasa_patron_cesantia_vejez_s_topada * (mPERIODO.Dias + mfactorSBC - (mdiasIncapacitados + mdiasApagarPendientes)) * (mtasa_patron_invalidez_vida / 100)
                        mprovision_invalidez_vida_patron_topada = mUMA * mtasa_patron_cesantia_vejez_s_topada * (mPERIODO.Dias + mfactorSBC - (mdiasIncapacitados + mdiasApagarPendientes)) * (mtasa_patron_invalidez_vida_topada / 100)
                    Else
                        mprovision_invalidez_vida_patron = (mTRABAJADOR.SueldoIntegrado) * (mPERIODO.Dias + mfactorSBC + mTieneConfianzaVacacionesLegales - (mdiasIncapacitados + mdiasApagarPendientes)) * (mtasa_patron_invalidez_vida / 100)
                        mprovision_invalidez_vida_patron_topada = (mTRABAJADOR.SueldoIntegrado) * (mPERIODO.Dias + mfactorSBC + mTieneConfianzaVacacionesLegales - (mdiasIncapacitados + mdiasApagarPendientes)) * (mtasa_patron_invalidez_vida_topada / 100)
                    End If
                    Dim mprovision_retiro_patron_topado As Double = (mTRABAJADOR.SueldoIntegrado) * (mPERIODO.Dias + mfactorSBC + mTieneConfianzaVacacionesLegales - (mdiasIncapacitados + mdiasApagarPendientes)) * (mtasa_patron_retiro / 100)
                    Dim mprovision_infonavit As Double
                    ' The same threshold rule as above, applied to the cvp rate, produces the
                    ' PROCV amount.
                    If mTRABAJADOR.SueldoIntegrado >= mtres_vsmv Then
                        mprovision_infonavit = mUMA * mtasa_patron_cesantia_vejez_s_topada * (mPERIODO.Dias + mfactorSBC + mTieneConfianzaVacacionesLegales - (mdiasIncapacitados + mdiasApagarPendientes)) * (mcuota_aportaciones_patronales_patron / 100)
                        Dim mCuotaInfonavitDiario As Double = (.Item("DNOM").Total)
                        Dim SEPD As Double = .Item("SEPD").Total
                        Dim DPEND As Double = .Item("DPEND").Total
                        Dim cuota_de_desempleo_patron_topada As Double = (mactividad_pensionado / 100)
                    Else
                        mprovision_infonavit = (mTRABAJADOR.SueldoIntegrado) * (mPERIODO.Dias + mfactorSBC + mTieneConfianzaVacacionesLegales - (mdiasIncapacitados + mdiasApagarPendientes)) * (mcuota_aportaciones_patronales_patron / 100)
                        Dim mDNOM As Double = mTRABAJADOR.SueldoIntegrado
                        Dim mCuotaInfonavitDiario As Double = (.Item("DNOM").Total)
                        Dim SEPD As Double = .Item("SEPD").Total
                        Dim DPEND As Double = .Item("DPEND").Total
                        Dim cuota_de_desempleo_patron_topada As Double = (mactividad_pensionado / 100)
                    End If
                    '
                    .Item("PROIV").Total = mprovision_invalidez_vida_patron
                    .Item("PIVOB").Total = mprovision_invalidez_vida_patron_topada
                    .Item("PROCV").Total = mprovision_infonavit
                    .Item("PIMSP").Total = mprovision_enfermedad_maternidad_especie + mprovision_enfermedad_maternidad_prestaciones + _
                    mprovision_invalidez_vida_pensionado + mprovision_retiro + mriesgo_trabajo_pensionado + _
                    mprovision_invalidez_vida_patron + mprovision_retiro_patron_topado + _
                    mprovision_infonavit


                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' PINFP equals SueldoIntegrado times the day count times 0.05. For example, SueldoIntegrado
    ''' 500, Dias 15, one bonus day and DAUS 2 give 500 × 14 × 0.05 = 350.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Descripcion 
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mfactorSBC As Integer = IIf(Mid(.Categoria, 1, 1) = "S", 1, 0)
                        Dim mdias_mes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim mTieneConfianzaVacacionesLegales As Integer = 0
                        ' The extra day applies only when all of these hold: the month of
                        ' FechaInicial has 31 days, Categoria starts with "Q", IsMesFin is set,
                        ' TipoTrabajador starts with "C" and PagoConfianza is on. The And
                        ' operators evaluate every test.
                        If mdias_mes = 31 And (Mid(.Categoria, 1, 1) = "Q") And .IsMesFin And (Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C") And gPARAMS02.PagoConfianza Then
                            mTieneConfianzaVacacionesLegales = 1
                        End If
                        Dim mdias_ausentes As Integer = mCONCEPTOS.Item("DAUS").Total
                        ' All absent days (DAUS) are subtracted here, including incapacitated
                        ' ones. A DAUS above the other days makes the result negative.
                        mCONCEPTOS.Item("PINFP").Total = (mTRABAJADOR.SueldoIntegrado) * (.Dias + mfactorSBC + (mTieneConfianzaVacacionesLegales) - mdias_ausentes) * 0.05
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prorates the yearly bonus days from dbTIPOSINTEGRACION over 365 by the paid days (DNOM +
    ''' SEPD + DPEND plus the extra day) and the daily salary. PROCN is then 40% of the result.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim mfactorSBC As Integer = IIf(Mid(.Categoria, 1, 1) = "S", 1, 0)
                        Dim mdias_mes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim mTieneConfianzaVacacionesLegales As Integer = 0
                        If mdias_mes = 31 And (Mid(.Categoria, 1, 1) = "Q") And .IsMesFin And (Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C") And gPARAMS02.PagoConfianza Then
                            mTieneConfianzaVacacionesLegales = 1
                        End If
                        'Buscando Tabla de Tipos de integracion.
                        Dim mantiguedad As Integer
                        Dim mProvision_aguinaldo As Double
                        ' Seniority is the completed years up to FechaFinal plus one. A
                        ' December hire with a period ending the next January gets seniority 1.
                        mantiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        ' The lookup matches the trimmed TipoTrabajador and the seniority, both
                        ' compared as text. Only the first matching row is used.
                        Dim mRows() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" + mTRABAJADOR.TipoTrabajador.Trim + "' AND antiguedad = '" & mantiguedad & "'")
                        If mRows.Length > 0 Then
                            Dim mRow As DataRow
                            mRow = mRows(0)
                            Dim mdias_aguinaldo As Integer = mRow.Item("dias_aguinaldo")
                            ' For example, 15 bonus days, DNOM 15, no SEPD or DPEND, no extra day
                            ' and SueldoDiario 300 give 15/365 × 15 × 300 = 184.93.
                            mProvision_aguinaldo = (mdias_aguinaldo / 365) * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + mTieneConfianzaVacacionesLegales) * mTRABAJADOR.SueldoDiario
                        End If
                        ' With no matching row the provision stays 0, so AGUI and PROCN are both
                        ' overwritten with 0 rather than left untouched.
                        mCONCEPTOS.Item("AGUI").Total = mProvision_aguinaldo
                        ' Following the example above, 184.93 × 0.4 gives PROCN 73.97.
                        mCONCEPTOS.Item("PROCN").Total = mProvision_aguinaldo * 0.4
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same steps as the bonus provision but uses dias_vacaciones and writes only PVAC.
    ''' The result is 0 when dbTIPOSINTEGRACION has no row for the type and seniority.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim mfactorSBC As Integer = IIf(Mid(.Categoria, 1, 1) = "S", 1, 0)
                        Dim mdias_mes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim mTieneConfianzaVacacionesLegales As Integer = 0
                        If mdias_mes = 31 And (Mid(.Categoria, 1, 1) = "Q") And .IsMesFin And (Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C") And gPARAMS02.PagoConfianza Then
                            mTieneConfianzaVacacionesLegales = 1
                        End If
                        'Buscando Tabla de Tipos de integracion.
                        Dim mantiguedad As Integer
                        Dim mProvision_vacaciones As Double
                        mantiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        Dim mRows() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" + mTRABAJADOR.TipoTrabajador.Trim + "' AND antiguedad = '" & mantiguedad & "'")
                        If mRows.Length > 0 Then
                            Dim mRow As DataRow
                            mRow = mRows(0)
                            Dim mdias_vacaciones As Integer = mRow.Item("dias_vacaciones")
                            ' For example, 12 vacation days, 15 paid days and SueldoDiario 300
                            ' give 12/365 × 15 × 300 = 147.95.
                            mProvision_vacaciones = (mdias_vacaciones / 365) * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + mTieneConfianzaVacacionesLegales) * mTRABAJADOR.SueldoDiario
                        End If
                        mCONCEPTOS.Item("PVAC").Total = mProvision_vacaciones
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' SAR equals SueldoIntegrado times the period days plus the possible extra day minus DAUS,
    ''' times 2%. Unlike PINFP, there is no extra day for an "S" category.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim dias_mes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim mTieneConfianzaVacacionesLegales As Integer = 0
                        If dias_mes = 31 And (Mid(.Categoria, 1, 1) = "Q") And .IsMesFin And (Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C") And gPARAMS02.PagoConfianza Then
                            mTieneConfianzaVacacionesLegales = 1
                        End If
                        Dim mdias_ausentes As Integer = mCONCEPTOS.Item("DAUS").Total
                        ' For example, SueldoIntegrado 400, Dias 15, no extra day and DAUS 1 give
                        ' 400 × 14 × 0.02 = 112.
                        Dim mprovision_SAR As Double = (mTRABAJADOR.SueldoIntegrado) * (mPERIODO.Dias + mTieneConfianzaVacacionesLegales - mdias_ausentes) * (2 / 100)
                        mCONCEPTOS.Item("SAR").Total = mprovision_SAR
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the same prorated vacation base as PVAC, without the extra day, and scales it by
    ''' the row's porcentaje_prima as a percent. With no matching row PROPV becomes 0.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mfactorSBC As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0)
                'Buscando Tabla de Tipos de integracion.
                Dim mantiguedad As Integer
                Dim mProvision_psione_vacaciones As Double
                mantiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim mRows() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" + mTRABAJADOR.TipoTrabajador.Trim + "' AND antiguedad = '" & mantiguedad & "'")
                If mRows.Length > 0 Then
                    Dim mRow As DataRow
                    mRow = mRows(0)
                    Dim mdias_vacaciones As Integer = mRow.Item("dias_vacaciones")
                    Dim mporc_prima As Double = mRow.Item("porcentaje_prima")
                    ' For example, 12 days, 15 paid days, SueldoDiario 300 and porcentaje_prima 25
                    ' give 147.95 × 0.25 = 36.99.
                    mProvision_psione_vacaciones = (mdias_vacaciones / 365) * (.Item("DNOM").Total + .Item("SEPD").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (mporc_prima / 100)
                End If
                .Item("PROPV").Total = mProvision_psione_vacaciones
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Accumulates two sums in one pass over every concept. The first is the payroll-percentage tax
    ''' and its base, from concepts listed in Conceptos2pSn. The second is BIETU, from concepts
    ''' listed in ConceptosIETU.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The three totals are reset before the += loop. Without the reset, each repeated
                ' run would add onto the previous result.
                mCONCEPTOS.Item("2%SN").Total = 0
                mCONCEPTOS.Item("B2%N").Total = 0
                mCONCEPTOS.Item("BIETU").Total = 0
                For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                    Dim cadena As String
                    ' The key must be a whole entry of the list (spaces stripped), so
                    ' Conceptos2pSn needs a comma after every key, including the last.
                    cadena = mCONCEPTO.Clave.Trim + ","
                    ' A concept counts toward 2%SN only when it is a "P" type, has a nonzero Total
                    ' and has Totaliza set. InStr returns a position, and any nonzero position
                    ' counts as a match.
                    If (InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & cadena)) And (mCONCEPTO.TipoConcepto.Trim = "P") And (mCONCEPTO.Total <> 0) And mCONCEPTO.Totaliza Then
                        ' _2PorcientoSobreNomina is multiplied in as stored, with no division by
                        ' 100, so it must already be a fraction. B2%N collects the untaxed base.
                        mCONCEPTOS.Item("2%SN").Total += mCONCEPTO.Total * (gPARAMS02._2PorcientoSobreNomina)
                        mCONCEPTOS.Item("B2%N").Total += mCONCEPTO.Total
                    End If
                    ' This test has no type, Totaliza or zero filter; any concept whose key is
                    ' one of the comma-separated entries in ConceptosIETU is added.
                    If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCONCEPTO.Clave.Trim & ",") Then
                        mCONCEPTOS.Item("BIETU").Total += mCONCEPTO.Total
                    End If
                Next
            End With
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sums the perceptions into PERC and the "AJUSTE" class perceptions into NOGR. PSIN and PSEX
    ''' are only reset to 0 here. c_CHEQ_NOMINA_ELECTRONICA2_ later reads PERC.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS) 'Descripcion 
        Try
            Dim gUMA_DIARIO As Double = gPARAMS02.UMA_Diario
            Dim gUMA_MENSUAL As Double = gPARAMS02.UMA_Diario
            Dim gUMA_ANUAL As Double = gPARAMS02.UMA_Diario
            Dim gUMA_BIMESTRE As Double = gPARAMS02.UMA_Diario
            With mCONCEPTOS
                mCONCEPTOS.Item("PERC").Total = 0
                mCONCEPTOS.Item("NOGR").Total = 0
                mCONCEPTOS.Item("PSIN").Total = 0
                mCONCEPTOS.Item("PSEX").Total = 0
                For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                    ' Only "P" concepts with Totaliza set count toward PERC.
                    If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Totaliza Then
                        mCONCEPTOS.Item("PERC").Total += mCONCEPTO.Total
                    End If
                    ' NOGR does not check Totaliza, so an "AJUSTE" perception counts here even
                    ' when it is left out of PERC.
                    If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                        mCONCEPTOS.Item("NOGR").Total += mCONCEPTO.Total
                    End If
                Next
            End With
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' DEDU becomes the sum of every "D" type concept with Totaliza set. It is reset first so
    ''' repeated runs do not accumulate. The MessageBox label differs from the method name.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Descripcion 
        Try
            With mCONCEPTOS
                mCONCEPTOS.Item("DEDU").Total = 0
                For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                    If mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza Then
                        mCONCEPTOS.Item("DEDU").Total += mCONCEPTO.Total
                    End If
                Next
            End With
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Turns PERC minus DEDU into the amount paid and routes it by the worker's TipoPago. A
    ''' negative net is moved to SGIRO. It needs PERC and DEDU already filled by the methods above.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Descripcion 
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim mNeto As Double = mCONCEPTOS.Item("PERC").Total - mCONCEPTOS.Item("DEDU").Total

                        If mCONCEPTOS.Item("DEDU").Total <> 0 Then
                            ' Here .SecuenciaActual comes from mPERIODO, the innermost With. The
                            ' net is passed before any clamping, so it may be negative. None of
                            ' this block runs when DEDU is 0, and SGIRO then keeps its previous
                            ' Total.
                            CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, .SecuenciaActual, mNeto, mPERIODO.Clave.Trim)
                            ' For example, PERC 1000 and DEDU 1200 give a net of -200. SGIRO
                            ' becomes 200 and the amount paid becomes 0.
                            If mNeto < 0 Then
                                Dim msobreGiroMonto As Double = mNeto * -1
                                mCONCEPTOS.Item("SGIRO").Total = msobreGiroMonto
                                mNeto = 0
                            Else
                                mCONCEPTOS.Item("SGIRO").Total = 0
                            End If
                        End If
                        ' A captured SGIRO replaces the computed one with Cap1. This does not
                        ' change mNeto, so the amount paid is still the clamped net.
                        If mCONCEPTOS("SGIRO").Capturado = True Then
                            mCONCEPTOS.Item("SGIRO").Total = mCONCEPTOS.Item("SGIRO").Cap1
                        End If
                        mCONCEPTOS.Item("CHEQ").Total = 0
                        mCONCEPTOS.Item("TOTA").Total = 0
                        mCONCEPTOS.Item("TARJ").Total = 0
                        ' The net, 0 once a shortfall went to SGIRO, goes to exactly one payment
                        ' concept. The match ignores case. Any other TipoPago leaves all three at 0.
                        If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                            mCONCEPTOS.Item("TARJ").Total = mNeto
                        ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                            mCONCEPTOS.Item("CHEQ").Total = mNeto
                        ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                            mCONCEPTOS.Item("TOTA").Total = mNeto
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Zeroes the three payment concepts that c_CHEQ_NOMINA_ELECTRONICA2_ would fill, so no check,
    ''' cash or card amount is left from an earlier calculation.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Descripcion 
        Try
            With mCONCEPTOS
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
            End With
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " + ex.Message)
        End Try
    End Function

End Class
