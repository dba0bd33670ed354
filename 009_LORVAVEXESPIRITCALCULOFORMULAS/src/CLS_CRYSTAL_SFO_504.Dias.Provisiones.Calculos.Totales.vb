' Fills in payroll concepts for one worker and one period: worked, rest, absence and leave days,
' then employer provisions (social security, housing fund, retirement, year-end bonus, vacation
' and vacation premium), then the perceptions total. Each method reads earlier totals from the
' shared concepts collection and writes its results back into it, so the calling order matters.
' DVIG needs DVAC, DIASC and DPXP; SEPD needs DNOM and DVIG; the provisions need DAUS, DINCAP,
' DNOM and DPEND; PERC sums everything else and must run last. Errors are shown in a message box
' and the calculation continues.
Imports LORVAVEX.ESPIRIT.CALCULO
Partial Public Class CLS_CRYSTAL_SFO_504
    Implements I_FORMULARIO



    ''' <summary>
    ''' Worked days equal the worker's DiasTrabajados minus vacation-type days (DVAC + DIASC +
    ''' DPXP). For example, 15 - (2 + 1 + 0) = 12. A captured DVIG skips the calculation and uses
    ''' Cap1 as given.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mDsDVIG As Double = 0.0
        Dim mDsDVAC As Double = 0.0
        Dim mTRABAJADOR_VIG As CLS_TRABAJADORc
        Dim mPeriodo_VIG As CLS_PERIODO
        Dim mCONCEPTOS_VIG As CLS_COLLECTION_CONCEPTOS

        Try
            mTRABAJADOR_VIG = mTRABAJADOR
            mPeriodo_VIG = mPERIODO
            mCONCEPTOS_VIG = mCONCEPTOS

            If mCONCEPTOS_VIG.Item("DVIG").Capturado = True Then
                mCONCEPTOS_VIG.Item("DVIG").Total = mCONCEPTOS_VIG.Item("DVIG").Cap1

            Else
                mDsDVIG = mCONCEPTOS_VIG.Item("DVAC").Total + mCONCEPTOS_VIG.Item("DIASC").Total + _
                mCONCEPTOS_VIG.Item("DPXP").Total
                ' This second sum of leave days only drives the fortnightly override below. It
                ' does not reduce DVIG.
                mDsDVAC = mCONCEPTOS_VIG.Item("DIASF").Total + mCONCEPTOS_VIG.Item("DIASO").Total + _
                mCONCEPTOS_VIG.Item("DIASP").Total + mCONCEPTOS_VIG.Item("DIASR").Total + _
                mCONCEPTOS_VIG.Item("DIASS").Total

                mCONCEPTOS_VIG.Item("DVIG").Total = mTRABAJADOR_VIG.DiasTrabajados - mDsDVIG

                ' The override needs three things: no payment by validity, a category starting
                ' with "Q", and more leave days than days worked. Then DVIG falls back to the full
                ' DiasTrabajados, for example 15 instead of 15 minus the vacation days. It is
                ' applied before the clamp below.
                If gPARAMS02.PagoVigencia = "NO" _
                AndAlso Mid(mPeriodo_VIG.Categoria, 1, 1) = "Q" And mDsDVAC > mTRABAJADOR_VIG.DiasTrabajados Then

                    mCONCEPTOS_VIG.Item("DVIG").Total = mTRABAJADOR_VIG.DiasTrabajados

                End If

                ' Keeps DVIG from going negative when the subtracted days exceed DiasTrabajados.
                ' For example, 3 worked days with 5 vacation days give -2, which becomes 0.
                If mCONCEPTOS_VIG.Item("DVIG").Total < 0.0 Then
                    mCONCEPTOS_VIG.Item("DVIG").Total = 0.0
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR_VIG.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Derives the seventh-day concept from the paid days. It also rewrites DAUS, so whichever of
    ''' this method and c_DAUS_DiasAusentismos runs later decides the DAUS value the provisions see.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim msueldo_dnom As Double = 0.0
        Dim msueldo_dvig As Double = 0.0

        Dim mTRABAJADOR_SEDP As CLS_TRABAJADORc
        Dim mCONCEPTOS_SEDP As CLS_COLLECTION_CONCEPTOS
        Dim mPeriodo_SEDP As CLS_PERIODO
        Try

            mTRABAJADOR_SEDP = mTRABAJADOR
            mPeriodo_SEDP = mPERIODO
            mCONCEPTOS_SEDP = mCONCEPTOS

            If gPARAMS02.PagoVigencia = "NO" Then
                msueldo_dnom = mCONCEPTOS_SEDP.Item("DNOM").Total / 6
            Else
                msueldo_dvig = mCONCEPTOS_SEDP.Item("DVIG").Total / 6
            End If

            ' Cap1 keeps one sixth of the nominal days and Total one sixth of the validity days.
            ' For example, DVIG 12 gives a SEPD total of 2.
            mCONCEPTOS_SEDP.Item("SEPD").Cap1 = mCONCEPTOS_SEDP.Item("DNOM").Total / 6
            mCONCEPTOS_SEDP.Item("SEPD").Total = mCONCEPTOS_SEDP.Item("DVIG").Total / 6

            ' A seven-day period gets no separate seventh day, so both values are zeroed.
            If mPeriodo_SEDP.Dias = 7 Then
                mCONCEPTOS_SEDP.Item("SEPD").Cap1 = 0
                mCONCEPTOS_SEDP.Item("SEPD").Total = 0
            End If

            ' Without validity payment, DAUS becomes the sum of eight absence and leave totals.
            ' With validity payment it is fixed at 7.
            If gPARAMS02.PagoVigencia = "NO" Then
                mCONCEPTOS_SEDP.Item("DAUS").Total = mCONCEPTOS_SEDP.Item("DIASF").Total + mCONCEPTOS_SEDP.Item("DINCAP").Total + mCONCEPTOS_SEDP.Item("DIASM").Total + mCONCEPTOS_SEDP.Item("DIAST").Total + mCONCEPTOS_SEDP.Item("DIASO").Total + mCONCEPTOS_SEDP.Item("DIASP").Total + mCONCEPTOS_SEDP.Item("DIASR").Total + mCONCEPTOS_SEDP.Item("DIASS").Total
            Else
                mCONCEPTOS_SEDP.Item("DAUS").Total = 7
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mTRABAJADOR_SEDP.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured value, or any nonzero Cap1, takes precedence. Otherwise the worker's
    ''' DiasAusentismo is used. Both conditions are evaluated because Or does not short-circuit.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mTRABAJADOR_AUS As CLS_TRABAJADORc
            Dim mCONCEPTOS_AUS As CLS_COLLECTION_CONCEPTOS
            mTRABAJADOR_AUS = mTRABAJADOR
            mCONCEPTOS_AUS = mCONCEPTOS

            If mCONCEPTOS_AUS.Item("DAUS").Cap1 <> 0.0 Or _
            mCONCEPTOS_AUS.Item("DAUS").Capturado = True Then
                mCONCEPTOS_AUS.Item("DAUS").Total = mCONCEPTOS_AUS.Item("DAUS").Cap1
            Else
                mCONCEPTOS_AUS.Item("DAUS").Total = mTRABAJADOR_AUS.DiasAusentismo
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts special-permission absences inside the period: one matching row in the worker's
    ''' absence table is one day.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim mCONCEPTOS_DPE As CLS_COLLECTION_CONCEPTOS
            Dim mTRABAJADOR_DPE As CLS_TRABAJADORc
            Dim mPeriodo_DPE As CLS_PERIODO

            mTRABAJADOR_DPE = mTRABAJADOR
            mCONCEPTOS_DPE = mCONCEPTOS
            mPeriodo_DPE = mPERIODO


            Dim tbAUSENT As DataTable = mTRABAJADOR_DPE.GetAusentismos

            ' Defaults to 0, so a worker without an absence table gets DPE = 0.
            Dim mValueDiasdpe As Integer

            If Not IsNothing(tbAUSENT) Then
                ' The dates are written in MM/dd/yyyy inside # delimiters, the date literal form
                ' DataTable.Select expressions parse. Both period ends are inclusive.
                Dim strFiltro As String = "(fecha_ausentismo>=#" & Format(mPeriodo_DPE.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPeriodo_DPE.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                mValueDiasdpe = tbAUSENT.Select(strFiltro).Length
            End If
            mCONCEPTOS_DPE.Item("DPE").Total = mValueDiasdpe


        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Copies the worker's rest days straight into DDESC, with no captured-value override.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            mCONCEPTOS.Item("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same rule as DAUS: a captured value or nonzero Cap1 wins, otherwise the worker's
    ''' DiasIncapacidad is used. DINCAP must be set before the social security provision reads it.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTOS_INCAP As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOS_INCAP = mCONCEPTOS
            If mCONCEPTOS_INCAP.Item("DINCAP").Cap1 <> 0.0 Or _
            mCONCEPTOS_INCAP.Item("DINCAP").Capturado = True Then
                mCONCEPTOS_INCAP.Item("DINCAP").Total = mCONCEPTOS_INCAP.Item("DINCAP").Cap1
            Else
                mCONCEPTOS_INCAP.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the employer social security provision from a dated table of percentage rates. It
    ''' writes PROIV and PROCV as components and PIMSP as the sum of eight components.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mPeriodo_PIMSP As CLS_PERIODO
            Dim mCONCEPTOS_PIMSP As CLS_COLLECTION_CONCEPTOS

            Dim cuota_fija_patronal As Double
            Dim cuota_patronal_especie As Double
            Dim primas_especie As Double
            Dim primas_riesgo As Double
            Dim enf_materinidad_patronal As Double
            Dim incapacidad_sm_patronal As Double
            Dim invalidez_vida_patronal As Double
            Dim guarderia_patronal As Double
            Dim cesantia_vejez_patronal As Double
            Dim aportacion_infonavit As Double
            Dim crp_patronal As Double
            Dim riesgo_trabajo As Double
            Dim invalidez_vida_semanales_s25 As Double
            Dim invalidez_vida_semanales_c25 As Double

            Dim mensual_uma As Double
            Dim mensual_sm As Double
            Dim month_days As Double

            mPeriodo_PIMSP = mPERIODO
            mCONCEPTOS_PIMSP = mCONCEPTOS

            ' The base is a daily figure, chosen by the PIMSP AplicaUma flag. The wage caps below
            ' are 25 times it and the excess threshold is 3 times it. For example, a base of 100
            ' gives thresholds of 2500 and 300.
            mensual_uma = IIf(mCONCEPTOS_PIMSP.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            mensual_sm = mensual_uma * 25
            crp_patronal = mensual_uma * 3

            month_days = Date.DaysInMonth(Year(mPeriodo_PIMSP.FechaInicial), Month(mPeriodo_PIMSP.FechaInicial))

            Dim dblDINCAP As Integer
            Dim dblDAUS As Integer
            Dim dr As DataRow
            Dim dot_days As Integer = 0
            Dim auxVL As Double = 0
            Dim auxARI As Double = 0
            Dim auxINF As Double = 0
            Dim auxDN As Double = 0

            ' Takes the newest rate row whose FECHA is on or before the period's final date. With
            ' no row, every rate stays 0, so every component below is 0 except riesgo_trabajo.
            Dim drs() As DataRow = dbPORCIMSS.Select("FECHA<='" & mPeriodo_PIMSP.FechaFinal & "'", "FECHA DESC")
            If drs.Length > 0 Then
                dr = drs(0)
                cuota_fija_patronal = dr.Item("cfp")
                cuota_patronal_especie = dr.Item("cpp")
                primas_especie = dr.Item("pdp")
                primas_riesgo = dr.Item("crpp")
                enf_materinidad_patronal = dr.Item("ivp")
                incapacidad_sm_patronal = dr.Item("guard")
                invalidez_vida_patronal = dr.Item("ivst")
                guarderia_patronal = IIf(Not IsDBNull(dr.Item("retiro")), dr.Item("retiro"), 0)
                cesantia_vejez_patronal = IIf(Not IsDBNull(dr.Item("cvp")), dr.Item("cvp"), 0)
                aportacion_infonavit = IIf(Not IsDBNull(dr.Item("APINF")), dr.Item("APINF"), 0)
            End If
            'NO LABORADOS
            dblDAUS = mCONCEPTOS_PIMSP.Item("DAUS").Total - mCONCEPTOS_PIMSP.Item("DINCAP").Total
            dblDINCAP = mCONCEPTOS_PIMSP.Item("DINCAP").Total
            ' Uses the work-risk rate of the first employer-registration row for the worker's key.
            ' With no row, that component is 0.
            drs = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If drs.Length > 0 Then
                dr = drs(0)
                riesgo_trabajo = dr.Item("RIESGO_TRABAJO")
            Else
                riesgo_trabajo = 0.0
            End If

            ' The fixed quota and the specie premiums count the period days minus incapacity. For
            ' example, 15 - 1 = 14 days. dot_days stays 0 throughout, so it adds nothing here.
            cuota_fija_patronal = mensual_uma * (mPeriodo_PIMSP.Dias + dot_days - dblDINCAP) * (cuota_fija_patronal / 100)
            ' The specie quota applies only to the part of the integrated wage above three times
            ' the base. For example, a wage of 500 over a threshold of 300 leaves 200 per day,
            ' times 14 days, times the rate.
            If mTRABAJADOR.SueldoIntegrado > crp_patronal Then
                cuota_patronal_especie = (mTRABAJADOR.SueldoIntegrado - crp_patronal) * (mPeriodo_PIMSP.Dias + dot_days - dblDINCAP) * (cuota_patronal_especie / 100)
            Else
                cuota_patronal_especie = 0.0
            End If
            primas_especie = mTRABAJADOR.SueldoIntegrado * (mPeriodo_PIMSP.Dias + dot_days - dblDINCAP) * (primas_especie / 100)
            primas_riesgo = mTRABAJADOR.SueldoIntegrado * (mPeriodo_PIMSP.Dias + dot_days - dblDINCAP) * (primas_riesgo / 100)
            ' From here on, the components subtract all absence days. For example, 15 - (1 + 2) =
            ' 12 days.
            riesgo_trabajo = mTRABAJADOR.SueldoIntegrado * (mPeriodo_PIMSP.Dias + dot_days - (dblDINCAP + dblDAUS)) * (riesgo_trabajo / 100)
            ' At or above 25 times the base, the PROIV daily figure becomes the base times the
            ' 'ivst' value instead of the worker's integrated wage. Below that, the integrated
            ' wage is used.
            If mTRABAJADOR.SueldoIntegrado >= mensual_sm Then
                invalidez_vida_semanales_c25 = mensual_uma * invalidez_vida_patronal * (mPeriodo_PIMSP.Dias - (dblDINCAP + dblDAUS)) * (enf_materinidad_patronal / 100)
            Else
                invalidez_vida_semanales_c25 = mTRABAJADOR.SueldoIntegrado * (mPeriodo_PIMSP.Dias + dot_days - (dblDINCAP + dblDAUS)) * (enf_materinidad_patronal / 100)
            End If

            incapacidad_sm_patronal = mTRABAJADOR.SueldoIntegrado * (mPeriodo_PIMSP.Dias + dot_days - (dblDINCAP + dblDAUS)) * (incapacidad_sm_patronal / 100)

            ' The same 25-times threshold switches the PROCV daily figure. The aux values set in
            ' either branch are not read afterwards in this method.
            If mTRABAJADOR.SueldoIntegrado >= mensual_sm Then
                invalidez_vida_semanales_s25 = mensual_uma * invalidez_vida_patronal * (mPeriodo_PIMSP.Dias + dot_days - (dblDINCAP + dblDAUS)) * (cesantia_vejez_patronal / 100)
                auxINF = mCONCEPTOS_PIMSP.Item("DNOM").Total
                auxVL = mCONCEPTOS_PIMSP.Item("DPEND").Total
                auxARI = aportacion_infonavit / 100

            Else

                invalidez_vida_semanales_s25 = mTRABAJADOR.SueldoIntegrado * (mPeriodo_PIMSP.Dias + dot_days - (dblDINCAP + dblDAUS)) * (cesantia_vejez_patronal / 100)
                auxINF = mTRABAJADOR.SueldoIntegrado
                auxDN = mCONCEPTOS_PIMSP.Item("DNOM").Total

                auxVL = mCONCEPTOS_PIMSP.Item("DPEND").Total
                auxARI = aportacion_infonavit / 100
            End If


            mCONCEPTOS_PIMSP.Item("PROIV").Total = invalidez_vida_semanales_c25
            mCONCEPTOS_PIMSP.Item("PROCV").Total = invalidez_vida_semanales_s25
            ' The PIMSP total is the sum of all eight components, so PROIV and PROCV are counted
            ' within it as well as stored separately.
            mCONCEPTOS_PIMSP.Item("PIMSP").Total = cuota_fija_patronal + cuota_patronal_especie + primas_especie + primas_riesgo + riesgo_trabajo + invalidez_vida_semanales_c25 + incapacidad_sm_patronal + invalidez_vida_semanales_s25

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The housing fund provision is 5% of the integrated wage times the period days, plus any
    ''' extra Sunday, minus DAUS. For example, 400 × (15 + 1 - 2) × 0.05 = 280.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADOR_PINFP As CLS_TRABAJADORc
            Dim mCONCEPTOS_PINFP As CLS_COLLECTION_CONCEPTOS
            Dim mPeriodo_PINFP As CLS_PERIODO
            mTRABAJADOR_PINFP = mTRABAJADOR
            mCONCEPTOS_PINFP = mCONCEPTOS
            mPeriodo_PINFP = mPERIODO
            Dim month_days = Date.DaysInMonth(Year(mPeriodo_PINFP.FechaInicial), Month(mPeriodo_PINFP.FechaInicial))
            Dim domingo As Integer = 0

            ' One extra day is added only when all five hold: the start month has 31 days, the
            ' category starts with "Q", the period closes the month, the worker type starts with
            ' "C", and PagoConfianza is set. And evaluates every operand.
            If month_days = 31 And Mid(mPeriodo_PINFP.Categoria, 1, 1) = "Q" And mPeriodo_PINFP.IsMesFin And Mid(mTRABAJADOR_PINFP.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                domingo = 1
            End If

            Dim cDAUS As Integer
            cDAUS = mCONCEPTOS_PINFP.Item("DAUS").Total

            'Infonavit TODOS LOS CONFIANZA
            mCONCEPTOS_PINFP.Item("PINFP").Total = mTRABAJADOR_PINFP.SueldoIntegrado * (mPeriodo_PINFP.Dias + domingo - cDAUS) * 0.05

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The bonus provision accrues dias_aguinaldo/365 of each paid day (DNOM + DPEND) at
    ''' SueldoDiario. For example, 15/365 × 15 × 365 = 225. If no row in the integration table
    ''' matches the worker type and seniority, the result is 0.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_PROAG As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOS_PROAG = mCONCEPTOS
            ' Seniority counts completed years of service plus one. A hire in December and a
            ' period ending the next January give 0 + 1 = 1.
            Dim int_antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim aguinaldo_valor As Double
            Dim drs() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & int_antiguedad & "'")
            If drs.Length > 0 Then
                aguinaldo_valor = (CInt(drs(0).Item("dias_aguinaldo")) / 365) * (mCONCEPTOS_PROAG.Item("DNOM").Total + mCONCEPTOS_PROAG.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            mCONCEPTOS_PROAG.Item("PROAG").Total = aguinaldo_valor
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Matches c_PROAG_PROVISION_AGUINALDO_ but writes AGUI. Its paid days also include the extra
    ''' Sunday granted under the same five-part condition used by the other provisions.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_AGUI As CLS_COLLECTION_CONCEPTOS
            Dim mTRABAJADOR_AGUI As CLS_TRABAJADORc
            Dim mPeriodo_AGUI As CLS_PERIODO

            mCONCEPTOS_AGUI = mCONCEPTOS
            mTRABAJADOR_AGUI = mTRABAJADOR
            mPeriodo_AGUI = mPERIODO

            Dim month_days = Date.DaysInMonth(Year(mPeriodo_AGUI.FechaInicial), Month(mPeriodo_AGUI.FechaInicial))
            Dim domingo As Integer = 0

            If month_days = 31 And Mid(mPeriodo_AGUI.Categoria, 1, 1) = "Q" And mPeriodo_AGUI.IsMesFin And Mid(mTRABAJADOR_AGUI.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                domingo = 1
            End If

            Dim int_antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim aguinaldo_valor As Double
            Dim drs() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & int_antiguedad & "'")
            If drs.Length > 0 Then
                aguinaldo_valor = (CInt(drs(0).Item("dias_aguinaldo")) / 365) * (mCONCEPTOS_AGUI.Item("DNOM").Total + mCONCEPTOS_AGUI.Item("DPEND").Total + domingo) * mTRABAJADOR.SueldoDiario
            End If
            mCONCEPTOS_AGUI.Item("AGUI").Total = aguinaldo_valor
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Vacation provision: dias_vacaciones/365 × (DNOM + DPEND + extra Sunday) × SueldoDiario. For
    ''' example, 12/365 × 15 × 365 = 180. If no table row matches, the result is 0.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_PVAC As CLS_COLLECTION_CONCEPTOS
            Dim mTRABAJADOR_PVAC As CLS_TRABAJADORc
            Dim mPeriodo_PVAC As CLS_PERIODO

            mCONCEPTOS_PVAC = mCONCEPTOS
            mTRABAJADOR_PVAC = mTRABAJADOR
            mPeriodo_PVAC = mPERIODO

            Dim month_days = Date.DaysInMonth(Year(mPeriodo_PVAC.FechaInicial), Month(mPeriodo_PVAC.FechaInicial))
            Dim domingo As Integer = 0

            If month_days = 31 And Mid(mPeriodo_PVAC.Categoria, 1, 1) = "Q" And mPeriodo_PVAC.IsMesFin And Mid(mTRABAJADOR_PVAC.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                domingo = 1
            End If

            Dim int_antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim vacaciones_valor As Double
            Dim drs() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & int_antiguedad & "'")
            If drs.Length > 0 Then
                vacaciones_valor = (CInt(drs(0).Item("dias_vacaciones")) / 365) * (mCONCEPTOS_PVAC.Item("DNOM").Total + mCONCEPTOS_PVAC.Item("DPEND").Total + domingo) * mTRABAJADOR.SueldoDiario
            End If
            mCONCEPTOS_PVAC.Item("PVAC").Total = vacaciones_valor
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' The vacation premium applies porcentaje_prima to the vacation accrual, with no extra Sunday.
    ''' For example, 12/365 × 15 × 365 × 25/100 = 45. If no table row matches, the result is 0.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_PROPV As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOS_PROPV = mCONCEPTOS
            Dim int_antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim int_vacaciones As Integer
            Dim dbl_porcentaje As Double
            Dim primavacaciones_valor As Double
            Dim drs() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & int_antiguedad & "'")
            If drs.Length > 0 Then
                int_vacaciones = drs(0).Item("dias_vacaciones")
                dbl_porcentaje = drs(0).Item("porcentaje_prima")
                primavacaciones_valor = ((int_vacaciones / 365) * (mCONCEPTOS_PROPV.Item("DNOM").Total + mCONCEPTOS_PROPV.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (dbl_porcentaje / 100))
            End If
            mCONCEPTOS_PROPV.Item("PROPV").Total = primavacaciones_valor
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The retirement provision is 2% of the integrated wage over the period days, plus the extra
    ''' Sunday, minus DAUS. For example, 400 × (15 + 0 - 2) × 0.02 = 104.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_SAR As CLS_COLLECTION_CONCEPTOS
            Dim mTRABAJADOR_SAR As CLS_TRABAJADORc
            Dim mPeriodo_SAR As CLS_PERIODO
            mCONCEPTOS_SAR = mCONCEPTOS
            mTRABAJADOR_SAR = mTRABAJADOR
            mPeriodo_SAR = mPERIODO
            Dim month_days = Date.DaysInMonth(Year(mPeriodo_SAR.FechaInicial), Month(mPeriodo_SAR.FechaInicial))
            Dim domingo As Integer = 0

            If month_days = 31 And Mid(mPeriodo_SAR.Categoria, 1, 1) = "Q" And mPeriodo_SAR.IsMesFin And Mid(mTRABAJADOR_SAR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                domingo = 1
            End If

            Dim DiasProv As Integer
            Dim sar As Double
            DiasProv = mCONCEPTOS_SAR.Item("DAUS").Total
            sar = mTRABAJADOR.SueldoIntegrado * (mPeriodo_SAR.Dias + domingo - DiasProv) * 0.02
            mCONCEPTOS_SAR.Item("SAR").Total = sar
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function


    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_AYDE As CLS_COLLECTION_CONCEPTOS
            Dim mTRABADOR_AYDE As CLS_TRABAJADORc

            mCONCEPTOS_AYDE = mCONCEPTOS
            mTRABADOR_AYDE = mTRABAJADOR

            ' A fixed amount is set only for an active worker of type "SAB" with company "003" and
            ' branch "043". In every other case AYDE keeps whatever Total it already had.
            If mTRABADOR_AYDE.Activo = True Then
                If mTRABADOR_AYDE.TipoTrabajador.Trim = "SAB" AndAlso (mTRABADOR_AYDE.ClaveCompania.Trim = "003" And mTRABADOR_AYDE.ClaveSucursal.Trim = "043") Then
                    mCONCEPTOS_AYDE.Item("AYDE").Total = 210.0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Both totals are reset before the loop so that repeated runs do not accumulate. This method
    ''' must run after every concept it sums.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            mCONCEPTOS.Item("PERC").Total = 0.0
            mCONCEPTOS.Item("NOGR").Total = 0.0
            For Each mCONCEPTO In mCONCEPTOS
                ' PERC adds every perception marked Totaliza. NOGR separately adds perceptions of
                ' class AJUSTE whether or not they are marked Totaliza, so one concept can count
                ' in both.
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Totaliza = True Then
                    mCONCEPTOS.Item("PERC").Total += mCONCEPTO.Total
                End If

                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS.Item("NOGR").Total += mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

End Class
