' Computes a worker's payroll day counts and cost provisions, each stored as the Total of a named
' concept in the shared concept collection for the current worker and period. Each function reads
' the worker, the period, global parameters and the shared tables, and writes one or more concept
' totals. Several depend on totals set by others: SEPD reads DVIG and overwrites DAUS, and the
' IMSS, INFONAVIT and SAR provisions read DAUS and DINCAP. PERC sums whatever totals exist when it
' runs, so callers must run these in dependency order. Any exception is shown in a message box and
' not rethrown, and no function returns a value.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_CRYSTAL_MELTANIA_507
    Implements I_FORMULARIO

    ''' <summary>
    ''' A captured DVIG takes its Cap1 value unchanged. Otherwise it is worked days minus the DVAC,
    ''' DIASC and DPXP absence totals, floored at zero. For example, 15 worked days with DVAC 2,
    ''' DIASC 1 and DPXP 0 gives 12.
    ''' </summary>
    Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim TRA As CLS_TRABAJADORc
        Dim PER As CLS_PERIODO
        Dim CONs As CLS_COLLECTION_CONCEPTOS

        Dim mDiasAusentismosTotales As Double = 0
        Dim mDiasFaltasAusentismosTotales As Double = 0

        Try
            TRA = mTRABAJADOR : PER = mPERIODO : CONs = mCONCEPTOS
            If CONs("DVIG").Capturado Then
                CONs("DVIG").Total = CONs("DVIG").Cap1
            Else
                '=+DVAC+DIASC+DPXP
                mDiasAusentismosTotales = CONs("DVAC").Total + CONs("DIASC").Total + CONs("DPXP").Total
                ' The five fault-type absences are not subtracted from DVIG. They are used only by
                ' the PagoVigencia "NO" check below.
                mDiasFaltasAusentismosTotales = CONs("DIASF").Total + CONs("DIASO").Total + CONs("DIASP").Total + CONs("DIASR").Total + CONs("DIASS").Total
                CONs("DVIG").Total = TRA.DiasTrabajados - mDiasAusentismosTotales

                'REVISAR SI EL PARAMETRO DE PAGO EN VIGENCIA ES NO (DESDE 2023-06-06) 2023-12-11
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' In a period whose category starts with "Q", if the fault absences exceed
                    ' worked days, DVIG goes back to the full worked days and the earlier
                    ' subtraction is discarded. For example, 15 worked days against 16 fault days
                    ' gives DVIG 15.
                    If Mid(PER.Categoria, 1, 1) = "Q" And mDiasFaltasAusentismosTotales > TRA.DiasTrabajados Then
                        CONs("DVIG").Total = TRA.DiasTrabajados
                    End If
                End If

                ' The floor applies after the override, so DVIG always leaves this branch
                ' non-negative. A captured value is kept as entered, even if negative.
                If CONs("DVIG").Total < 0 Then CONs("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TRA.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' SEPD keeps two sixths side by side: Cap1 is DNOM/6 and Total is DVIG/6. For example, DVIG 12
    ''' gives Total 2.
    ''' </summary>
    Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRA As CLS_TRABAJADORc
        Try
            TRA = mTRABAJADOR
            With mPERIODO
                With mCONCEPTOS
                    Dim mDias As Double = If(gPARAMS02.PagoVigencia = "NO", (.Item("DNOM").Total / 6), (.Item("DVIG").Total / 6))
                    .Item("SEPD").Cap1 = (.Item("DNOM").Total / 6)
                    .Item("SEPD").Total = (.Item("DVIG").Total / 6)

                    ' Seven-day periods get no seventh-day amount, so both values are zeroed after
                    ' being computed.
                    If mPERIODO.Dias = 7 Then
                        .Item("SEPD").Cap1 = 0
                        .Item("SEPD").Total = 0
                    End If

                    'REVISAR SI EL PARAMETRO DE PAGO EN VIGENCIA ES NO (DESDE 2023-06-06) 2023-12-11
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' This overwrites whatever DAUS held before, including a value from
                        ' c_DAUS_DiasAusentismos. The DAUS that later provisions read therefore
                        ' depends on which of the two ran last. With PagoVigencia "NO" it is the
                        ' sum of eight absence concepts; otherwise it is a fixed 7.
                        .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                    Else

                        .Item("DAUS").Total = 7

                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & TRA.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' DAUS uses the entered Cap1 when it is non-zero or flagged as captured, so a captured zero
    ''' still counts. Otherwise it falls back to the worker's absence-day figure.
    ''' </summary>
    Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim TRA As CLS_TRABAJADORc = Nothing
        Dim CONs As CLS_COLLECTION_CONCEPTOS
        Try
            TRA = mTRABAJADOR
            CONs = mCONCEPTOS
            If CONs("DAUS").Cap1 <> 0 Or _
               CONs("DAUS").Capturado Then
                CONs("DAUS").Total = CONs("DAUS").Cap1
            Else
                CONs("DAUS").Total = TRA.DiasAusentismo
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts special-permission days as the number of the worker's absence rows dated within the
    ''' period, inclusive, with type 'PE'. Each row counts as one day. A missing absence table gives
    ''' 0.
    ''' </summary>
    Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TRA As CLS_TRABAJADORc : Dim CONs As CLS_COLLECTION_CONCEPTOS : Dim PER As CLS_PERIODO
        Dim mDV As Integer
        Try
            TRA = mTRABAJADOR : CONs = mCONCEPTOS : PER = mPERIODO
            Dim dtDIAS As DataTable
            dtDIAS = TRA.GetAusentismos
            Dim FILTRO As String
            mDV = 0
            If dtDIAS IsNot Nothing Then
                ' The dates are written as #MM/dd/yyyy# literals, the date format DataTable filter
                ' expressions expect, whatever the machine's regional settings.
                FILTRO = "(fecha_ausentismo>=#" & Format(PER.FechaInicial, "MM/dd/yyyy") & "#)" & " AND " & _
                         "(fecha_ausentismo<=#" & Format(PER.FechaFinal, "MM/dd/yyyy") & "#)" & " AND " & _
                         "(tipo_ausentismo IN ('PE'))"
                mDV = dtDIAS.Select(FILTRO).Length
            End If
            CONs("DPE").Total = mDV
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' Copies the worker's rest-day figure with no captured override, unlike DAUS and
            ' DINCAP.
            mCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same override rule as DAUS: a non-zero or captured Cap1 wins, otherwise the worker's
    ''' incapacity days are used.
    ''' </summary>
    Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CON As CLS_COLLECTION_CONCEPTOS
            CON = mCONCEPTOS
            If CON("DINCAP").Cap1 <> 0 Or _
               CON("DINCAP").Capturado Then
                CON("DINCAP").Total = CON("DINCAP").Cap1
            Else
                CON("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS

                    ' Picks the daily base: the UMA when the PIMSP concept is flagged "SI",
                    ' otherwise the minimum wage. msb below is this same variable, because Visual
                    ' Basic names are not case-sensitive. msb3 is the 25-times cap and msb4 the
                    ' 3-times threshold.
                    Dim mSB As Double = IIf(.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim msb3 As Double = mSB * 25
                    Dim msb4 As Double = mSB * 3
                    Dim mTotalDias As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    'obtener las tablas de porcentajes
                    Dim mPORCS As DataRow()
                    Dim mPORC As DataRow
                    Dim mCFP As Double : Dim mCPP As Double : Dim mPDP As Double : Dim mCRPP As Double : Dim mRTP As Double : Dim mIVP As Double : Dim mGUARD As Double : Dim mIVST As Double : Dim mRETIRO As Double : Dim mCVP As Double : Dim mAPINF As Double
                    Dim mDAB As Integer = 0

                    '-------------------------
                    '03/05/2021
                    '-------------------------

                    mPORCS = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")

                    ' With no rate row at or before now, every percentage stays 0, so only the
                    ' work-risk component, whose rate comes from the employer registry, can be
                    ' non-zero.
                    If mPORCS.Length > 0 Then

                        ' Rows are sorted by FECHA descending, so the first one is the most recent
                        ' rate set already in force.
                        mPORC = mPORCS(0)

                        mCFP = mPORC("cfp")
                        mCPP = mPORC("cpp")
                        mPDP = mPORC("pdp")
                        mCRPP = mPORC("crpp")
                        mIVP = mPORC("ivp")
                        mGUARD = mPORC("guard")
                        mIVST = mPORC("ivst")
                        ' Only retiro, cvp and APINF are checked for DBNull and default to 0. The
                        ' other rate columns are converted directly.
                        mRETIRO = IIf(Not IsDBNull(mPORC("retiro")), mPORC("retiro"), 0)
                        mCVP = IIf(Not IsDBNull(mPORC("cvp")), mPORC("cvp"), 0)
                        mAPINF = IIf(Not IsDBNull(mPORC("APINF")), mPORC("APINF"), 0)

                    End If

                    ' The non-incapacity absence days are DAUS minus DINCAP. Integer assignment
                    ' rounds fractional day totals.
                    Dim mDiasPatron As Integer = (.Item("DAUS").Total - .Item("DINCAP").Total)
                    Dim mDiasIncapacidad As Integer = .Item("DINCAP").Total
                    Dim mDatosPatronales As DataRow()
                    Dim mDatoPatronal As DataRow

                    ' The work-risk premium comes from the first employer-registry row for this
                    ' worker's key. If there is no row, the premium is 0.
                    mDatosPatronales = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
                    If mDatosPatronales.Length > 0 Then

                        mDatoPatronal = mDatosPatronales(0)
                        mRTP = mDatoPatronal("RIESGO_TRABAJO")

                    Else

                        mRTP = 0

                    End If

                    ' The fixed fee and the two benefit components count period days minus
                    ' incapacity days only (mDAB stays 0). For example, a base of 100, 15 days, 2
                    ' incapacity days and a 20% rate give 100*13*0.20 = 260.
                    Dim mCuotaFija As Double = msb * (mPERIODO.Dias + mDAB - mDiasIncapacidad) * (mCFP / 100)
                    ' Only the part of the integrated wage above three daily bases is charged. For
                    ' example, a wage of 500 over a base of 100 is charged on 200 per day.
                    Dim mExcesoTresSM As Double = If(mTRABAJADOR.SueldoIntegrado > msb4, (mTRABAJADOR.SueldoIntegrado - msb4) * (mPERIODO.Dias + mDAB - mDiasIncapacidad) * (mCPP / 100), 0)
                    Dim mPrestacionesSinDinero As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + mDAB - mDiasIncapacidad) * (mPDP / 100)
                    Dim mPrestacionesConDinero As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + mDAB - mDiasIncapacidad) * (mCRPP / 100)
                    ' Work risk, invalidity, childcare and retirement-age components also subtract
                    ' the non-incapacity absence days, so they count period days minus the whole
                    ' DAUS.
                    Dim mRiesgoTrabajo As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + mDAB - (mDiasIncapacidad + mDiasPatron)) * (mRTP / 100)
                    ' At or above 25 bases the wage is capped, and the base times the mIVST table
                    ' factor is used instead of the worker's integrated wage.
                    Dim mInvalidezVida As Double = If(mTRABAJADOR.SueldoIntegrado >= msb3, msb * mIVST * (mPERIODO.Dias - (mDiasIncapacidad + mDiasPatron)) * (mIVP / 100), mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + mDAB - (mDiasIncapacidad + mDiasPatron)) * (mIVP / 100))
                    Dim mGuarderias As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + mDAB - (mDiasIncapacidad + mDiasPatron)) * (mGUARD / 100)
                    Dim mCesantiaVejez As Double
                    Dim mAportacionInfonavit As Double
                    If mTRABAJADOR.SueldoIntegrado >= msb3 Then
                        mCesantiaVejez = msb * mIVST * (mPERIODO.Dias + mDAB - (mDiasIncapacidad + mDiasPatron)) * (mCVP / 100)
                        mAportacionInfonavit = msb * mIVST * (.Item("DNOM").Total + .Item("DPEND").Total) * (mAPINF / 100)
                    Else
                        mCesantiaVejez = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + mDAB - (mDiasIncapacidad + mDiasPatron)) * (mCVP / 100)
                        mAportacionInfonavit = mTRABAJADOR.SueldoIntegrado * (.Item("DNOM").Total + .Item("DPEND").Total) * (mAPINF / 100)
                    End If
                    ' Invalidity and retirement-age amounts are also stored separately. PIMSP is
                    ' the sum of the eight components listed.
                    .Item("PROIV").Total = mInvalidezVida
                    .Item("PROCV").Total = mCesantiaVejez
                    .Item("PIMSP").Total = mCuotaFija + mExcesoTresSM + mPrestacionesSinDinero + mPrestacionesConDinero + mRiesgoTrabajo + mInvalidezVida + mGuarderias + mCesantiaVejez
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The provision is 5% of the integrated wage times period days plus a possible extra day minus
    ''' DAUS. For example, a wage of 400, 15 days, 1 extra day and DAUS 2 give 400*14*0.05 = 280.
    ''' </summary>
    Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim CON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With mPERIODO
                Dim mTotalDias As Integer = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                Dim mDolarBonos As Integer = 0
                ' The extra day applies only when all of these hold: the period's starting month
                ' has 31 days, the category starts with "Q", the period is month-end, the worker
                ' type starts with "C", and PagoConfianza is set. The same test recurs in AGUI,
                ' PVAC and SAR.
                If mTotalDias = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(TRA.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                    mDolarBonos = 1

                Else

                    mDolarBonos = 0

                End If

                Dim mDiasInca As Integer = CON("DAUS").Total
                CON("PINFP").Total = TRA.SueldoIntegrado * (.Dias + mDolarBonos - mDiasInca) * 0.05
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function


    Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CON As CLS_COLLECTION_CONCEPTOS

            CON = mCONCEPTOS
            ' DateDiff by year counts calendar-year boundaries crossed, not full years served. A
            ' hire late in one year with a period end early the next gives 1, so seniority 2. The
            ' other provisions use AniosCumplidos instead.
            Dim mAntiguedad As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim mDatosViejos As DataRow()
            Dim mDatoViejo As DataRow
            Dim mAguinaldoViejo As Double


            ' Looks up the factor row by worker type and seniority, both compared as text. If no
            ' row matches, the provision is 0.
            mDatosViejos = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mAntiguedad & "'")
            If mDatosViejos.Length > 0 Then

                mDatoViejo = mDatosViejos(0)

                ' Pro-rates the yearly bonus days over the days worked. For example, 15 bonus
                ' days, DNOM+DPEND of 15 and a daily wage of 730 give 15/365*15*730 = 450.
                mAguinaldoViejo = (CInt(mDatoViejo("dias_aguinaldo")) / 365) * (CON("DNOM").Total + CON("DPEND").Total) * mTRABAJADOR.SueldoDiario

            Else

                mAguinaldoViejo = 0

            End If

            CON("PROAG").Total = mAguinaldoViejo


        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function


    Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CON As CLS_COLLECTION_CONCEPTOS
            CON = mCONCEPTOS
            Dim TRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim PER As CLS_PERIODO = mPERIODO

            Dim mTotalDias As Integer = Date.DaysInMonth(Year(PER.FechaInicial), Month(PER.FechaInicial))
            Dim mDolarBonos As Integer = 0

            If mTotalDias = 31 And Mid(PER.Categoria, 1, 1) = "Q" And PER.IsMesFin And Mid(TRA.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                mDolarBonos = 1

            Else

                mDolarBonos = 0

            End If

            ' Seniority is completed years plus one, so the first year of service looks up row 1.
            Dim mAntiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim mDatosViejos As DataRow()
            Dim mDatoViejo As DataRow
            Dim mAguinaldoViejo As Double


            mDatosViejos = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mAntiguedad & "'")
            If mDatosViejos.Length > 0 Then

                mDatoViejo = mDatosViejos(0)

                ' Same pro-rating as PROAG, but the extra day is added to the counted days. For
                ' example, 15 bonus days, 15+0+1 days and a daily wage of 730 give 480.
                mAguinaldoViejo = (((CInt(mDatoViejo("dias_aguinaldo")) / 365) * (CON("DNOM").Total + CON("DPEND").Total + mDolarBonos)) * mTRABAJADOR.SueldoDiario)

            Else

                mAguinaldoViejo = 0

            End If

            CON("AGUI").Total = mAguinaldoViejo
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CON As CLS_COLLECTION_CONCEPTOS
            CON = mCONCEPTOS
            Dim TRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim PER As CLS_PERIODO = mPERIODO

            Dim mTotalDias As Integer = Date.DaysInMonth(Year(PER.FechaInicial), Month(PER.FechaInicial))
            Dim mDolarBonos As Integer = 0

            If mTotalDias = 31 And Mid(PER.Categoria, 1, 1) = "Q" And PER.IsMesFin And Mid(TRA.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                mDolarBonos = 1

            Else

                mDolarBonos = 0

            End If


            Dim mAntiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim mDatosViejos As DataRow()
            Dim mDatoViejo As DataRow
            Dim mVacacionesViejo As Double


            ' A worker type or seniority with no factor row leaves the vacation provision at 0.
            mDatosViejos = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mAntiguedad & "'")
            If mDatosViejos.Length > 0 Then

                mDatoViejo = mDatosViejos(0)
                ' Vacation days per year are pro-rated over DNOM, DPEND and the extra day, then
                ' multiplied by the daily wage.
                mVacacionesViejo = ((CInt(mDatoViejo("dias_vacaciones")) / 365) * (CON("DNOM").Total + CON("DPEND").Total + mDolarBonos)) * mTRABAJADOR.SueldoDiario

            Else

                mVacacionesViejo = 0

            End If

            CON("PVAC").Total = mVacacionesViejo


        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function


    Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CON As CLS_COLLECTION_CONCEPTOS

            CON = mCONCEPTOS

            ' Seniority here uses completed years plus one, matching AGUI and PVAC.
            Dim mAntiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim mDatosViejos As DataRow()
            Dim mDatoViejo As DataRow

            Dim mPrimaVacacionalViejo As Double

            mDatosViejos = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mAntiguedad & "'")
            If mDatosViejos.Length > 0 Then

                mDatoViejo = mDatosViejos(0)

                Dim mDiasVacaciones As Integer = mDatoViejo("dias_vacaciones")
                Dim mPorcentajePrima As Double = mDatoViejo("porcentaje_prima")
                ' The vacation provision is scaled by the premium percentage, with no extra day.
                ' For example, 12 vacation days, 15 counted days, a daily wage of 365 and a 25%
                ' premium give 180*0.25 = 45.
                mPrimaVacacionalViejo = ((mDiasVacaciones / 365) * (CON("DNOM").Total + CON("DPEND").Total)) * mTRABAJADOR.SueldoDiario * (mPorcentajePrima / 100)

            Else

                mPrimaVacacionalViejo = 0

            End If

            CON("PROPV").Total = mPrimaVacacionalViejo

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CON As CLS_COLLECTION_CONCEPTOS
            CON = mCONCEPTOS
            Dim TRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim PER As CLS_PERIODO = mPERIODO

            Dim mTotalDias As Integer = Date.DaysInMonth(Year(PER.FechaInicial), Month(PER.FechaInicial))
            Dim mDolarBonos As Integer = 0

            ' DAUS is taken as whole days. The provision is 2% of the integrated wage times period
            ' days plus the extra day minus DAUS.
            Dim mDiasInc As Integer = CON("DAUS").Total
            If mTotalDias = 31 And Mid(PER.Categoria, 1, 1) = "Q" And PER.IsMesFin And Mid(TRA.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                mDolarBonos = 1

            Else

                mDolarBonos = 0

            End If


            CON("SAR").Total = mTRABAJADOR.SueldoIntegrado * (PER.Dias + mDolarBonos - mDiasInc) * (2 / 100)


        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CON As CLS_COLLECTION_CONCEPTOS
            CON = mCONCEPTOS
            Dim TRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim PER As CLS_PERIODO = mPERIODO

            ' Only active workers of type "SAB" in company "003", branch "043" receive the fixed
            ' 210. For anyone else, AYDE keeps whatever Total it already had.
            If TRA.Activo AndAlso TRA.TipoTrabajador.Trim = "SAB" AndAlso (TRA.ClaveCompania.Trim = "003" And TRA.ClaveSucursal.Trim = "043") Then

                CON("AYDE").Total = 210

            End If

        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function


    Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Both accumulators are zeroed first so that running this again does not add onto the
            ' previous sums.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            ' Walks every concept in collection order and reads totals as they stand, so it must
            ' run after the functions that set perception concepts. Perceptions flagged Totaliza
            ' go to PERC, and perceptions of class "AJUSTE" go to NOGR. A concept meeting both
            ' rules is counted in both.
            For Each C As CLS_CONCEPTO In mCONCEPTOS
                If C.TipoConcepto.Trim = "P" And C.Totaliza Then mCONCEPTOS("PERC").Total += C.Total
                If (C.TipoConcepto.Trim = "P") And C.ClaseCon.Trim = "AJUSTE" Then mCONCEPTOS("NOGR").Total += C.Total
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
End Class
