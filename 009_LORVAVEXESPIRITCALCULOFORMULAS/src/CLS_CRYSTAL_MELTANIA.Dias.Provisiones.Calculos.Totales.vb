' Computes a worker's day counts and employer provisions for one payroll period, writing each
' result into the Total of a keyed entry in the concept collection passed in; no function returns
' a value explicitly. The methods chain through that collection: DVIG feeds SEPD, DAUS and DINCAP
' feed the IMSS, INFONAVIT and SAR provisions, and DNOM and DPEND feed the aguinaldo, vacation,
' prima and retirement amounts. c_SEPD_SeptimoDia also writes DAUS, which c_DAUS_DiasAusentismos
' overwrites, so the order of those two calls decides which value survives. c_PERC_PERCEPCIONES_
' sums whatever totals exist when it runs, so it must run after the concepts it adds up. Shared
' inputs are the global parameters in gPARAMS02 and the global tables dbPORCIMSS, gdtREgPATRONALES
' and dbTIPOSINTEGRACION, and every method catches its own exceptions and shows them in a message
' box, keeping any totals already written.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MODELOS
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MODELOS.CLS_COLLECTION_CONCEPTOS
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MODELOS.CLS_SALDOS_COLLECTION
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MODELOS.CLS_TIEMPoEXTRA_COLLECTION

Partial Public Class CLS_CRYSTAL_MELTANIA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets DVIG to the worker's days minus days not covered, floored at zero, unless a value was
    ''' captured by hand. Example: DiasTrabajados 15 with DVAC 3, DIASC 0 and DPXP 1 gives 11.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTrabajador As CLS_TRABAJADORc
        Dim oPeriodo As CLS_PERIODO
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim oConcepto As CLS_CONCEPTO
        Dim d_tot_dias_no_cub As Double = 0
        Dim int_dias_otros_pagos As Double = 0

        Try
            oTrabajador = mTRABAJADOR
            oPeriodo = mPERIODO
            oConceptos = mCONCEPTOS

            ' A hand capture wins outright: Cap1 becomes the total and none of the day sums below
            ' are read.
            If oConceptos("DVIG").Capturado = True Then
                oConceptos("DVIG").Total = oConceptos("DVIG").Cap1
            Else
                ' Vacation, DIASC and DPXP days are the ones taken off worked days to get DVIG.
                d_tot_dias_no_cub = oConceptos("DVAC").Total + oConceptos("DIASC").Total + oConceptos("DPXP").Total
                ' These five absence and payment totals are only used by the test below and never
                ' subtracted.
                int_dias_otros_pagos = oConceptos("DIASF").Total + oConceptos("DIASO").Total + oConceptos("DIASP").Total + oConceptos("DIASR").Total + oConceptos("DIASS").Total

                oConceptos("DVIG").Total = oTrabajador.DiasTrabajados - d_tot_dias_no_cub
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' For period categories starting with "Q", when the other-payment days exceed
                    ' worked days, DVIG goes back to the full worked days. Example: 15 worked days
                    ' and 16 other-payment days give DVIG 15, whatever was subtracted above. And
                    ' evaluates both sides, and an empty Categoria makes Mid return "", so the
                    ' test is false.
                    If Mid(oPeriodo.Categoria, 1, 1) = "Q" And int_dias_otros_pagos > oTrabajador.DiasTrabajados Then
                        oConceptos("DVIG").Total = oTrabajador.DiasTrabajados
                    End If
                End If
                ' The subtraction can go below zero when not-covered days exceed worked days, so
                ' it is clamped here.
                If oConceptos("DVIG").Total < 0 Then
                    oConceptos("DVIG").Total = 0
                End If

            End If

        Catch ex As Exception
            ' The message carries the trimmed worker key so the failing worker can be found.
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & oTrabajador.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' SEPD stores a sixth of DNOM in Cap1 and a sixth of DVIG in Total, so c_DVIG_DiasTrabajados
    ''' must run first. Example: DVIG 12 gives a total of 2. It also sets DAUS depending on
    ''' PagoVigencia.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTrabajador As CLS_TRABAJADORc
        Dim oPeriodo As CLS_PERIODO
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS

        Try
            oTrabajador = mTRABAJADOR
            oPeriodo = mPERIODO
            oConceptos = mCONCEPTOS

            Dim d_prom_sep_diario

            'CALCULO ANTERIOR CON FALTAS
            If gPARAMS02.PagoVigencia = "NO" Then
                d_prom_sep_diario = oConceptos("DNOM").Total / 6
            Else
                d_prom_sep_diario = oConceptos("DVIG").Total / 6
            End If

            oConceptos("SEPD").Cap1 = oConceptos("DNOM").Total / 6
            oConceptos("SEPD").Total = oConceptos("DVIG").Total / 6
            ' Seven-day periods get no separate SEPD amount, so both values are zeroed after being
            ' computed.
            If oPeriodo.Dias = 7 Then
                oConceptos("SEPD").Cap1 = 0
                oConceptos("SEPD").Total = 0
            End If

            'CALCULO ANTERIOR CON FALTAS
            If gPARAMS02.PagoVigencia = "NO" Then
                ' With PagoVigencia "NO", DAUS is the sum of the eight absence and incapacity day
                ' concepts, so those must already be calculated.
                oConceptos("DAUS").Total = oConceptos("DIASF").Total + oConceptos("DINCAP").Total + oConceptos("DIASM").Total + oConceptos("DIAST").Total + oConceptos("DIASO").Total + oConceptos("DIASP").Total + oConceptos("DIASR").Total + oConceptos("DIASS").Total
            Else
                ' Any other PagoVigencia sets DAUS to a fixed 7, whatever the period length.
                oConceptos("DAUS").Total = 7
            End If
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & oTrabajador.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' DAUS takes the captured value when Cap1 is nonzero or the concept is marked captured;
    ''' otherwise it takes the worker's DiasAusentismo. A capture of zero with Capturado True still
    ''' yields 0, so a zero can be forced by hand. This replaces whatever c_SEPD_SeptimoDia put in
    ''' DAUS.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            'CAMBIOS PARA DIAS DE AUSENTISMO
            oConceptos = mCONCEPTOS

            If oConceptos("DAUS").Cap1 <> 0 Or oConceptos("DAUS").Capturado = True Then
                oConceptos("DAUS").Total = oConceptos("DAUS").Cap1
            Else
                oConceptos("DAUS").Total = oTrabajador.DiasAusentismo
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the worker's absence rows of type 'PE' dated inside the period, both ends included,
    ''' and stores the count as DPE days. Each matching row counts as one day.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS
            Dim oPeriodo As CLS_PERIODO
            Dim int_permisos As Integer
            oConceptos = mCONCEPTOS
            oPeriodo = mPERIODO
            Dim dt As DataTable
            dt = oTrabajador.GetAusentismos()

            ' With no absence table, int_permisos keeps its default 0, so DPE becomes 0.
            If dt IsNot Nothing Then
                Dim sFiltro As String
                ' DataTable filter expressions take date literals between # signs in
                ' month/day/year order, so the dates are formatted that way.
                sFiltro = "(fecha_ausentismo>=#" & Format(oPeriodo.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(oPeriodo.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                int_permisos = dt.Select(sFiltro).Length
            End If

            oConceptos("DPE").Total = int_permisos

        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' DDESC is copied straight from the worker's DiasDescanso, with no capture override.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim ooTrabajador As CLS_TRABAJADORc = mTRABAJADOR

            mCONCEPTOS("DDESC").Total = ooTrabajador.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture rule as DAUS: a nonzero Cap1 or a captured flag overrides the worker's
    ''' DiasIncapacidad.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim oConceptos As CLS_COLLECTION_CONCEPTOS

            oConceptos = mCONCEPTOS

            If oConceptos("DINCAP").Cap1 <> 0 Or oConceptos("DINCAP").Capturado = True Then
                oConceptos("DINCAP").Total = oConceptos("DINCAP").Cap1
            Else
                oConceptos("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

#Region "**********  PROVISIONES  ***********"

    ''' <summary>
    ''' The IMSS provision reads day totals from DAUS, DINCAP, DNOM and DPEND, rates from dbPORCIMSS
    ''' and the risk rate from gdtREgPATRONALES. It writes PROIV, PROCV and the summed PIMSP, so the
    ''' day concepts must be calculated first.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'CONSEGUIMOS UMA
            Dim d_sd_uma As Double
            ' AplicaUma "SI" selects the UMA daily value as the base. Any other value selects the
            ' minimum wage. IIf evaluates both arguments either way.
            d_sd_uma = IIf(oConceptos("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            'GUARDAMOS EN UNA VARIABLE 25 VECES UMA Y 3 VECES UMA
            Dim d_veints_cinco_uma As Double = d_sd_uma * 25
            Dim d_tres_uma As Double = d_sd_uma * 3

            'CONSEGUIMOS LAS DEMAS VARIABLES NECESARIAS
            Dim int_dias_mes As Integer = CInt(Date.DaysInMonth(Year(oPeriodo.FechaInicial), Month(oPeriodo.FechaInicial)))

            ' DiasSubsidio stays 0 here, so every day count below reduces to period days minus the
            ' days subtracted.
            Dim DiasSubsidio As Integer = 0


            Dim rwPorcentajes As DataRow()
            Dim rwPorcentaje As DataRow
            Dim cfp, cpp, pdp, crpp, retiroN, ivp, guardP, ivst, cvp, APINFP As Double
            ' The rows are sorted by date descending, so the first one is the most recent rate set
            ' dated no later than now. If none match, every rate stays 0, and only the risk part
            ' can be nonzero.
            rwPorcentajes = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            If rwPorcentajes.Length > 0 Then
                rwPorcentaje = rwPorcentajes(0)
                cfp = rwPorcentaje("cfp")
                cpp = rwPorcentaje("cpp")
                pdp = rwPorcentaje("pdp")
                crpp = rwPorcentaje("crpp")
                ivp = rwPorcentaje("ivp")
                guardP = rwPorcentaje("guard")
                ivst = rwPorcentaje("ivst")
                ' Only these three columns are checked for DBNull and defaulted to 0; the other
                ' rate columns are read as they are.
                retiroN = IIf(Not IsDBNull(rwPorcentaje("retiro")), rwPorcentaje("retiro"), 0)
                cvp = IIf(Not IsDBNull(rwPorcentaje("cvp")), rwPorcentaje("cvp"), 0)
                APINFP = IIf(Not IsDBNull(rwPorcentaje("APINF")), rwPorcentaje("APINF"), 0)
            End If

            Dim DiasS, DiasI As Integer
            ' DiasS is absences other than incapacity, since DAUS includes DINCAP. Example: DAUS 3
            ' and DINCAP 1 give DiasS 2 and DiasI 1.
            DiasS = CInt(oConceptos("DAUS").Total - oConceptos("DINCAP").Total)
            DiasI = CInt(oConceptos("DINCAP").Total)

            'BUSCAMOS EL PORCENTAJE DE RIESGO DE TRABAJO ASIGNADO
            Dim riesgoT As Double
            Dim rwRegPat As DataRow()
            Dim rwRegPatronal As DataRow
            ' The risk rate comes from the first registration row for the worker's key, or 0 when
            ' no row matches.
            rwRegPat = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If rwRegPat.Length > 0 Then
                rwRegPatronal = rwRegPat(0)
                riesgoT = rwRegPatronal("RIESGO_TRABAJO")
            Else
                riesgoT = 0
            End If


            'CALCULOS
            Dim cuotaFija, excedente, prestDinero, gastosMedicos, riesgo, IV, retiro, cesantia, guarderia As Double

            ' The fixed fee is charged on the base amount, not on the worker's integrated salary,
            ' and only incapacity days are removed. Example: base 100, 15 days, DiasI 1 and cfp 20
            ' give 100*14*0.20 = 280.
            cuotaFija = d_sd_uma * (oPeriodo.Dias + DiasSubsidio - DiasI) * (cfp / 100)
            ' Only the part of the integrated salary above 3x the base is charged. Example:
            ' SueldoIntegrado 400 with base 100 charges 100 per day.
            If mTRABAJADOR.SueldoIntegrado > d_tres_uma Then
                excedente = (mTRABAJADOR.SueldoIntegrado - d_tres_uma) * (oPeriodo.Dias + DiasSubsidio - DiasI) * (cpp / 100)
            Else
                excedente = 0
            End If
            prestDinero = mTRABAJADOR.SueldoIntegrado * (oPeriodo.Dias + DiasSubsidio - DiasI) * (pdp / 100)
            gastosMedicos = mTRABAJADOR.SueldoIntegrado * (oPeriodo.Dias + DiasSubsidio - DiasI) * (crpp / 100)
            ' Risk, IV, guarderia and cesantia remove both incapacity and other absence days,
            ' unlike the four parts above.
            riesgo = mTRABAJADOR.SueldoIntegrado * (oPeriodo.Dias + DiasSubsidio - (DiasI + DiasS)) * (riesgoT / 100)
            ' At or above 25x the base, the salary used becomes base times ivst. This branch's day
            ' count leaves out DiasSubsidio, which is 0 anyway.
            If mTRABAJADOR.SueldoIntegrado >= d_veints_cinco_uma Then
                IV = d_sd_uma * ivst * (oPeriodo.Dias - (DiasI + DiasS)) * (ivp / 100)
            Else
                IV = mTRABAJADOR.SueldoIntegrado * (oPeriodo.Dias + DiasSubsidio - (DiasI + DiasS)) * (ivp / 100)
            End If

            guarderia = mTRABAJADOR.SueldoIntegrado * (oPeriodo.Dias + DiasSubsidio - (DiasI + DiasS)) * (guardP / 100)

            ' The same 25x cap applies to cesantia and retiro. Retiro counts DNOM plus DPEND days
            ' instead of period days.
            If mTRABAJADOR.SueldoIntegrado >= d_veints_cinco_uma Then
                cesantia = d_sd_uma * ivst * (oPeriodo.Dias + DiasSubsidio - (DiasI + DiasS)) * (cvp / 100)
                retiro = d_sd_uma * ivst * (oConceptos("DNOM").Total + oConceptos("DPEND").Total) * (APINFP / 100)

            Else
                cesantia = mTRABAJADOR.SueldoIntegrado * (oPeriodo.Dias + DiasSubsidio - (DiasI + DiasS)) * (cvp / 100)
                retiro = mTRABAJADOR.SueldoIntegrado * (oConceptos("DNOM").Total + oConceptos("DPEND").Total) * (APINFP / 100)
            End If

            ' IV and cesantia are also stored on their own, besides being included in the PIMSP
            ' sum.
            oConceptos("PROIV").Total = IV
            oConceptos("PROCV").Total = cesantia
            oConceptos("PIMSP").Total = cuotaFija + excedente + prestDinero + gastosMedicos + riesgo + IV + guarderia + cesantia

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The INFONAVIT provision is 5% of the integrated salary over period days, plus any extra day,
    ''' minus DAUS days.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTrabajador As CLS_TRABAJADORc
            Dim oPeriodo As CLS_PERIODO
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS
            oTrabajador = mTRABAJADOR
            oConceptos = mCONCEPTOS
            oPeriodo = mPERIODO

            Dim int_dias_mes As Integer = CInt(Date.DaysInMonth(Year(oPeriodo.FechaInicial), Month(oPeriodo.FechaInicial)))

            Dim DiaExtraConfianza As Integer = 0
            Dim DiasAfectado As Integer

            ' The extra day applies only when the month of the start date has 31 days, the
            ' category starts with "Q", the period ends the month, the worker type starts with "C"
            ' and PagoConfianza is set. All five must hold.
            If int_dias_mes = 31 And Mid(oPeriodo.Categoria, 1, 1) = "Q" And oPeriodo.IsMesFin And Mid(oTrabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                DiaExtraConfianza = 1
            End If

            ' DAUS already includes incapacity days, so they are not subtracted separately here.
            DiasAfectado = CInt(oConceptos("DAUS").Total)

            ' Example: SueldoIntegrado 300, 15 days, an extra day and 2 absences give 300*14*0.05
            ' = 210.
            oConceptos("PINFP").Total = oTrabajador.SueldoIntegrado * (oPeriodo.Dias + DiaExtraConfianza - DiasAfectado) * 0.05
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' antiguedad is completed years of service plus one. A hire in December with a period
            ' ending the next January gives 1.
            Dim antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim monto As Double
            Dim rwTipoIntegracion As DataRow()

            ' The integration row is matched by worker type and the seniority computed above. With
            ' no match, monto stays 0 and PROAG is set to 0.
            rwTipoIntegracion = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If rwTipoIntegracion.Length > 0 Then
                ' The annual aguinaldo days are prorated over DNOM plus DPEND days at the daily
                ' salary. Example: 15 days of aguinaldo, 15 days and a salary of 365 give
                ' 15/365*15*365 = 225.
                monto = (CInt(rwTipoIntegracion(0)("dias_aguinaldo")) / 365) * (oConceptos("DNOM").Total + oConceptos("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            oConceptos("PROAG").Total = monto

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same prorated aguinaldo as c_PROAG_PROVISION_AGUINALDO_, but it adds the month-end extra day
    ''' to the days counted and writes AGUI instead of PROAG.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS
            Dim oTrabajador As CLS_TRABAJADORc
            Dim oPeriodo As CLS_PERIODO
            oConceptos = mCONCEPTOS
            oTrabajador = mTRABAJADOR
            oPeriodo = mPERIODO
            Dim monto As Double

            Dim int_dias_mes As Integer = CInt(Date.DaysInMonth(Year(oPeriodo.FechaInicial), Month(oPeriodo.FechaInicial)))

            Dim DiaExtraConfianza As Integer = 0

            ' The extra-day test is the same one used for the INFONAVIT and SAR provisions.
            If int_dias_mes = 31 And Mid(oPeriodo.Categoria, 1, 1) = "Q" And oPeriodo.IsMesFin And Mid(oTrabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                DiaExtraConfianza = 1
            End If

            Dim antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim rwTipoIntegracion As DataRow()
            rwTipoIntegracion = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")

            If rwTipoIntegracion.Length > 0 Then
                ' Example: 15 days of aguinaldo, 15 days plus the extra day and a salary of 365
                ' give 15/365*16*365 = 240.
                monto = (CInt(rwTipoIntegracion(0)("dias_aguinaldo")) / 365) * (oConceptos("DNOM").Total + oConceptos("DPEND").Total + DiaExtraConfianza) * mTRABAJADOR.SueldoDiario
            End If

            oConceptos("AGUI").Total = monto

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation provision: the same proration and extra-day rule as AGUI, but driven by the
    ''' dias_vacaciones column and written to PVAC.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                       ByVal mPERIODO As CLS_PERIODO,
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS
            Dim oTrabajador As CLS_TRABAJADORc
            Dim oPeriodo As CLS_PERIODO
            oConceptos = mCONCEPTOS
            oTrabajador = mTRABAJADOR
            oPeriodo = mPERIODO
            Dim monto As Double

            Dim int_dias_mes As Integer = CInt(Date.DaysInMonth(Year(oPeriodo.FechaInicial), Month(oPeriodo.FechaInicial)))

            Dim DiaExtraConfianza As Integer = 0

            If int_dias_mes = 31 And Mid(oPeriodo.Categoria, 1, 1) = "Q" And oPeriodo.IsMesFin And Mid(oTrabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                DiaExtraConfianza = 1
            End If

            Dim antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim rwTipoIntegracion As DataRow()
            rwTipoIntegracion = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")

            If rwTipoIntegracion.Length > 0 Then
                monto = (CInt(rwTipoIntegracion(0)("dias_vacaciones")) / 365) * (oConceptos("DNOM").Total + oConceptos("DPEND").Total + DiaExtraConfianza) * mTRABAJADOR.SueldoDiario
            End If

            oConceptos("PVAC").Total = monto

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The vacation premium prorates dias_vacaciones like PVAC, with no extra day, and applies
    ''' porcentaje_prima. Example: 12 days, 15 days worked, a salary of 365 and 25% give 12*15*0.25
    ''' = 45. With no matching row, PROPV is 0.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                        ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim monto As Double
            Dim antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim rwTipoIntegracion As DataRow()
            rwTipoIntegracion = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If rwTipoIntegracion.Length > 0 Then
                Dim dias_vacas As Integer = CInt(rwTipoIntegracion(0)("dias_vacaciones"))
                Dim porciento As Double = CDbl(rwTipoIntegracion(0)("porcentaje_prima"))
                monto = (dias_vacas / 365) * (oConceptos("DNOM").Total + oConceptos("DPEND").Total) * mTRABAJADOR.SueldoDiario * (porciento / 100)
            End If

            oConceptos("PROPV").Total = monto

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' SAR uses the same day base as the INFONAVIT provision, period days plus the extra day minus
    ''' DAUS, at 2% of the integrated salary.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS
            Dim oTrabajador As CLS_TRABAJADORc
            Dim oPeriodo As CLS_PERIODO
            oConceptos = mCONCEPTOS
            oTrabajador = mTRABAJADOR
            oPeriodo = mPERIODO
            Dim monto As Double

            Dim int_dias_mes As Integer = CInt(Date.DaysInMonth(Year(oPeriodo.FechaInicial), Month(oPeriodo.FechaInicial)))

            Dim DiaExtraConfianza As Integer = 0
            Dim DiasAfectado As Integer

            If int_dias_mes = 31 And Mid(oPeriodo.Categoria, 1, 1) = "Q" And oPeriodo.IsMesFin And Mid(oTrabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                DiaExtraConfianza = 1
            End If

            DiasAfectado = CInt(oConceptos("DAUS").Total)

            monto = mTRABAJADOR.SueldoIntegrado * (oPeriodo.Dias + DiaExtraConfianza - DiasAfectado) * 0.02

            oConceptos("SAR").Total = monto

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets AYDE to a fixed 210 only for active workers of type "SAB" in company "003", branch
    ''' "043". For anyone else the existing AYDE total is left untouched rather than reset.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            If oTrabajador.Activo = True AndAlso oTrabajador.TipoTrabajador.Trim = "SAB" AndAlso (oTrabajador.ClaveCompania.Trim = "003" And oTrabajador.ClaveSucursal.Trim = "043") Then
                oConceptos("AYDE").Total = 210
            End If

        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Totals perceptions by walking every concept in the collection. A "P" concept marked Totaliza
    ''' adds to PERC, and a "P" concept of class "AJUSTE" adds to NOGR, so one concept can add to
    ''' both.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' Both sums are zeroed first so that running the calculation again does not pile onto
            ' the previous totals.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS

                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Totaliza = True Then
                    mCONCEPTOS("PERC").Total += mCONCEPTO.Total
                End If
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += mCONCEPTO.Total
                End If

            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
#End Region
End Class
