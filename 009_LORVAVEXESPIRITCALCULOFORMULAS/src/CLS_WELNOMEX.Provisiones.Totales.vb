' Payroll formulas that each take a worker, a period and the concept collection, read other
' concepts' totals plus global tables and parameters, and write their result into one or more
' named concepts of the same collection rather than returning it. The methods depend on one
' another only through those totals. DINCAP, DVAC and DAUS, set from the worker by
' c_NO_CALCULADO_INCAPACITADO, feed the IMSS, INFONAVIT and SAR provisions. PERC and DEDU feed the
' net-pay concepts CHEQ, CHEQ1, TOTA and TARJ, and EXEN feeds EXDED and EXNDE, so callers must run
' the producers first. Every method catches its own exceptions and shows them in a message box,
' which leaves any totals not yet written at their previous values.
Imports System.Windows.Forms

Partial Public Class CLS_WELNOMEX
    Implements I_FORMULARIO

#Region "CALCULOS  DINAMICOS "

    ''' <summary>
    ''' Builds the employer IMSS provision from the latest employer rate row and the worker's risk
    ''' rate, then stores eight parts. It writes only at the end, so an exception leaves PIMSP,
    ''' PROIV and PROCV untouched.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '================================================================
            '117
            '================================================================
            Dim PERIODO As CLS_PERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            ' All rates are percentages divided by 100 where used. Any rate not found stays 0, so
            ' its part computes to 0.
            Dim salmin, salmin25, salmin3, CFP, CPP, PDP, CRPP, RTP, IVP, GUARD, IVST, RET, CVP, APINF As Double
            Dim vPERCEC As Double
            Dim vGR As Double
            Dim vPATRN As Double
            Dim vPROIV As Double
            Dim vPOABRI As Double
            Dim vDVIG, vDVAC, vDPEND, vAPINF, vSUELDO As Double

            Dim vIMSSPAT As Double
            Dim rows() As DataRow
            Dim row As DataRow

            Dim vPROCV As Double

            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS
            salmin = gPARAMS02.SalarioMinimoDf
            ' Thresholds used below: 3 minimum wages for the excess-fee part and 25 minimum wages
            ' for the cap on the IVP and CVP bases.
            salmin25 = salmin * 25
            salmin3 = salmin * 3
            'TABLA DE PORCENTAJES_PATRONALES
            rows = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            ' rows is sorted by FECHA descending, so rows(0) is the most recent rate set dated on
            ' or before now. With no row, every table rate stays 0.
            If rows.Length > 0 Then
                row = rows(0)
                CFP = row("cfp")
                CPP = row("cpp")
                PDP = row("pdp")
                CRPP = row("crpp")
                IVP = row("ivp")
                GUARD = row("guard")
                IVST = row("ivst")
                ' Only retiro, cvp and APINF fall back to 0 when null. The other columns are
                ' converted directly, so a null there throws and lands in the Catch.
                RET = IIf((Not IsDBNull(row("retiro"))), row("retiro"), 0)
                CVP = IIf((Not IsDBNull(row("cvp"))), row("cvp"), 0)
                APINF = IIf((Not IsDBNull(row("APINF"))), row("APINF"), 0)
            End If
            Dim vPERCSUM As Double
            Dim vDAUS As Integer
            Dim vDINCAP As Integer

            ' Storing the totals in Integer rounds fractional day counts to whole days before they
            ' enter the day arithmetic below.
            vDAUS = CONCEPTOS("DAUS").Total
            vDINCAP = CONCEPTOS("DINCAP").Total

            ' The risk-of-work rate comes from the worker's row in the employer-registration
            ' table. A worker with no row gets 0.
            rows = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If rows.Length > 0 Then
                row = rows(0)
                RTP = row("RIESGO_TRABAJO")
            Else
                RTP = 0
            End If

            ' Fixed fee on the minimum wage for the period days not on disability. For example,
            ' salmin 100, Dias 15, DINCAP 2 and CFP 20 give 100 × 13 × 0.2 = 260.
            vPERCSUM = salmin * (PERIODO.Dias - vDINCAP) * (CFP / 100)

            ' Only the part of the integrated salary above 3 minimum wages is charged. For
            ' example, 500 against 300 with 13 days and CPP 1 gives 200 × 13 × 0.01 = 26.
            If mTRABAJADOR.SueldoIntegrado > salmin3 Then
                vPERCEC = (mTRABAJADOR.SueldoIntegrado - salmin3) * (PERIODO.Dias - vDINCAP) * (CPP / 100)
            Else
                vPERCEC = 0
            End If


            ' These two parts use the full integrated salary and subtract only disability days,
            ' not absences.
            vIMSSPAT = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias - vDINCAP) * (PDP / 100)
            vPOABRI = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias - vDINCAP) * (CRPP / 100)


            ' From here on, the day base subtracts both disability and absence days.
            vPROIV = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias - (vDINCAP + vDAUS)) * (RTP / 100)


            ' At or above 25 minimum wages, the base becomes salmin × IVST instead of the salary.
            ' For example, salmin 100 and salary 3000 ≥ 2500 use 100 × IVST per day.
            If mTRABAJADOR.SueldoIntegrado >= salmin25 Then
                vPATRN = salmin * IVST * (PERIODO.Dias - (vDINCAP + vDAUS)) * (IVP / 100)
            Else
                vPATRN = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias - (vDINCAP + vDAUS)) * (IVP / 100)
            End If

            vGR = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias - (vDINCAP + vDAUS)) * (GUARD / 100)

            ' Same 25-minimum-wage cap as above, applied to the CVP rate.
            If mTRABAJADOR.SueldoIntegrado >= salmin25 Then
                vPROCV = salmin * IVST * (PERIODO.Dias - (vDINCAP + vDAUS)) * (CVP / 100)

                vDVIG = CONCEPTOS("DVIG").Total
                vDVAC = CONCEPTOS("DVAC").Total
                vDPEND = CONCEPTOS("DPEND").Total
                vAPINF = APINF / 100
            Else
                vPROCV = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias - (vDINCAP + vDAUS)) * (CVP / 100)

                vSUELDO = mTRABAJADOR.SueldoIntegrado
                vDVIG = CONCEPTOS("DVIG").Total
                vDVAC = CONCEPTOS("DVAC").Total
                vDPEND = CONCEPTOS("DPEND").Total
                vAPINF = APINF / 100
            End If


            ' PROIV and PROCV receive the IVP and CVP parts. PIMSP receives the sum of all eight
            ' parts computed above.
            CONCEPTOS("PROIV").Total = vPATRN
            CONCEPTOS("PROCV").Total = vPROCV
            CONCEPTOS("PIMSP").Total = vPERCSUM + vPERCEC + vIMSSPAT + vPOABRI + vPROIV + vPATRN + vGR + vPROCV

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' INFONAVIT provision at a fixed 5% of integrated salary over the period days minus absences.
    ''' Disability days are not subtracted here. For example, 400 × (15 − 1) × 0.05 = 280.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '================================================================
            '118
            '================================================================
            Dim PERIODO As CLS_PERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS


            Dim vDAUS As Integer


            With mTRABAJADOR

                PERIODO = mPERIODO
                CONCEPTOS = mCONCEPTOS
                vDAUS = CONCEPTOS("DAUS").Total
                '5% de  sueldo integrado
                CONCEPTOS("PINFP").Total = .SueldoIntegrado * (PERIODO.Dias - vDAUS) * 0.05
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Christmas-bonus provision, prorated from the bonus days in the integration table for the
    ''' worker's type and seniority year.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '================================================================
            '119
            '================================================================
            Dim PERIODO As CLS_PERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim Aguidias As Double
            Dim rows() As System.Data.DataRow
            Dim antiguedad As Integer

            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            ' DateDiff by year counts calendar-year boundaries crossed, not completed years. A
            ' hire on the last day of one year with a period ending the next day gives 1, so
            ' antiguedad is 2.
            antiguedad = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1    '30/06/2003  AÑO  SE MODIFICO POR LA DE AUTORIZA 
            rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            ' With no table row for this type and seniority, Aguidias stays 0 and PROAG is set to
            ' 0. For example, 15 bonus days, 73 counted days and a daily wage of 200 give 15/365 ×
            ' 73 × 200 = 600.
            If rows.Length > 0 Then
                Aguidias = (CInt(rows(0)("dias_aguinaldo")) / 365) * (CONCEPTOS("DVIG").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            CONCEPTOS("PROAG").Total = Aguidias
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same formula and lookup as c_PROAG_PROVISION_AGUINALDO_, but it writes the result into AGUI.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '================================================================
            '120
            '================================================================
            Dim PERIODO As CLS_PERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim Aguidias As Double
            Dim rows() As System.Data.DataRow
            Dim antiguedad As Integer

            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            antiguedad = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1    '30/06/2003  AÑO  SE MODIFICO POR LA DE AUTORIZA 
            rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If rows.Length > 0 Then
                Aguidias = (CInt(rows(0)("dias_aguinaldo")) / 365) * (CONCEPTOS("DVIG").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            CONCEPTOS("AGUI").Total = Aguidias
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation provision: the same proration as the bonus, using dias_vacaciones from the
    ''' integration table row. It writes 0 into PVAC when no row matches.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '================================================================
            '121
            '================================================================
            Dim PERIODO As CLS_PERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim Vacadias As Double
            Dim rows() As System.Data.DataRow
            Dim antiguedad As Integer

            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            antiguedad = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1    '30/06/2003  AÑO  SE MODIFICO POR LA DE AUTORIZA 
            rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")

            If rows.Length > 0 Then
                Vacadias = (CInt(rows(0)("dias_vacaciones")) / 365) * (CONCEPTOS("DVIG").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            CONCEPTOS("PVAC").Total = Vacadias
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation-premium provision: the prorated vacation pay scaled by the table's premium
    ''' percentage.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '122
        Try
            Dim PERIODO As CLS_PERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim Vacadias As Double
            Dim VacaP As Integer
            Dim rows() As DataRow
            Dim antiguedad As Integer
            Dim PORCPRIMA As Double

            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS
            antiguedad = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1    '30/06/2003  AÑO  SE MODIFICO POR LA DE AUTORIZA 
            rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If rows.Length > 0 Then
                VacaP = rows(0)("dias_vacaciones")
                PORCPRIMA = rows(0)("porcentaje_prima")
                ' For example, 12 vacation days, 73 counted days, a daily wage of 200 and 25% give
                ' 12/365 × 73 × 200 × 0.25 = 120. Without a row, PROPV is set to 0.
                Vacadias = ((VacaP / 365) * (CONCEPTOS("DVIG").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario * (PORCPRIMA / 100))
            End If
            CONCEPTOS("PROPV").Total = Vacadias
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' SAR provision at a fixed 2% of integrated salary over the period days minus absences.
    ''' Disability days are not subtracted.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '================================================================
            '127
            '================================================================


            Dim PERIODO As CLS_PERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim vDAUS As Integer
            Dim vSUELDINT As Double



            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS


            With mTRABAJADOR
                vDAUS = CONCEPTOS("DAUS").Total
                vSUELDINT = .SueldoIntegrado
                CONCEPTOS("SAR").Total = vSUELDINT * (PERIODO.Dias - vDAUS) * 0.02   'Tasa SAR 2%
            End With


        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '================================================================
            '139
            '================================================================
            Dim CONCEPTO As CLS_CONCEPTO

            ' The reset is needed because the loop adds with +=. Without it, a second run would
            ' add onto the previous total.
            mCONCEPTOS("PERC").Total = 0
            For Each CONCEPTO In mCONCEPTOS
                ' Only concepts typed P with Totaliza set count toward PERC.
                If CONCEPTO.TipoConcepto.Trim = "P" And CONCEPTO.Totaliza Then
                    mCONCEPTOS("PERC").Total += CONCEPTO.Total
                End If

            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '================================================================
            '140
            '================================================================
            Dim CONCEPTO As CLS_CONCEPTO

            ' The reset is needed because the loop adds with +=. Only concepts typed D with
            ' Totaliza set are added.
            mCONCEPTOS("DEDU").Total = 0
            For Each CONCEPTO In mCONCEPTOS
                If CONCEPTO.TipoConcepto.Trim = "D" And CONCEPTO.Totaliza Then
                    mCONCEPTOS("DEDU").Total += CONCEPTO.Total
                End If

            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net pay goes to CHEQ only for card or cheque workers, case-insensitively. For other payment
    ''' types CHEQ keeps whatever value it already had. PERC and DEDU must already be computed.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '================================================================
            '141
            '================================================================
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS 'TRABAJADOR  SOLO CHEQUE O TARJETA ?
                    .Item("CHEQ").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '================================================================
            '145
            '================================================================
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    ' Here only concepts 51, 59, 65 and REDO are subtracted from PERC, not the
                    ' whole DEDU total.
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cash-paid workers get PERC minus DEDU in TOTA. For any other payment type TOTA is left
    ''' unchanged.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '================================================================
            '160  PARA EL CALCULO DE NOMINA EN EFECTIVO TOTAL
            '================================================================

            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS 'TRABAJADOR  SOLO CHEQUE O TARJETA ?
                Dim vTOTAL_NOMINA As Double
                vTOTAL_NOMINA = .Item("PERC").Total - .Item("DEDU").Total
                ' All three net-pay concepts are cleared first, so exactly one receives the net
                ' amount. A payment type other than TARJETA, CHEQUE or EFECTIVO leaves all three
                ' at 0.
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = vTOTAL_NOMINA
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = vTOTAL_NOMINA
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = vTOTAL_NOMINA
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '================================================================
            '172
            '================================================================
            Dim CONCEPTO As CLS_CONCEPTO

            Dim vEXTOT As Double

            vEXTOT = 0

            ' Adds the exempt part of every concept, regardless of its type or Totaliza flag.
            For Each CONCEPTO In mCONCEPTOS

                vEXTOT += CONCEPTO.Exento 'ES LA SUMATORIA
            Next
            mCONCEPTOS("EXEN").Total = vEXTOT

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits EXEN into a deductible share set by FactorSubcidio, a percentage, and the remainder.
    ''' For example, EXEN 1000 with a factor of 30 gives EXDED 300 and EXNDE 700.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '================================================================
            '173    174
            '================================================================
            Dim vFACSUB, vEXDED, vEXNDE As Double

            With mCONCEPTOS
                ' With a factor of 0, neither EXDED nor EXNDE is written, so both keep their
                ' previous values.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    vFACSUB = (gPARAMS02.FactorSubcidio / 100)

                    vEXDED = (.Item("EXEN").Total * vFACSUB)

                    vEXNDE = .Item("EXEN").Total - vEXDED

                    .Item("EXDED").Total = vEXDED

                    .Item("EXNDE").Total = vEXNDE
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '================================================================
            '1 75 PERCEPCION GRAVADA  TIPO 80
            '1 76 PERCEPCION GRAVADA  TIPO 86
            '1 77 PERCEPCION GRAVADA  TIPO 79
            '================================================================

            Dim CONCEPTO As CLS_CONCEPTO

            Dim vPGR1 As Double
            Dim vPGR2 As Double
            Dim vPGR3 As Double

            vPGR1 = 0
            vPGR2 = 0
            vPGR3 = 0

            For Each CONCEPTO In mCONCEPTOS
                ' Concepts are grouped by Reglamento: 80 goes to PGR1, 86 to PGR2 and 79 to PGR3.
                ' Any other value is ignored. Each total is rebuilt from 0 on every call.
                Select Case CONCEPTO.Reglamento

                    Case 80
                        vPGR1 += CONCEPTO.Gravado 'ES LA SUMATORIA
                    Case 86
                        vPGR2 += CONCEPTO.Gravado 'ES LA SUMATORIA
                    Case 79
                        vPGR3 += CONCEPTO.Gravado 'ES LA SUMATORIA
                End Select
            Next

            mCONCEPTOS("PGR1").Total = vPGR1
            mCONCEPTOS("PGR2").Total = vPGR2
            mCONCEPTOS("PGR3").Total = vPGR3

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '================================================================
            '1176 2%SN
            '================================================================
            Dim CONCEPTO As CLS_CONCEPTO

            ' Reset before accumulating, so repeated runs do not add up.
            mCONCEPTOS.Item("2%SN").Total = 0
            For Each CONCEPTO In mCONCEPTOS
                ' A key matches only as a whole entry of Conceptos2pSn (spaces ignored), so the last
                ' entry in that list needs a trailing comma. The nonzero position InStr returns
                ' counts as True.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & CONCEPTO.Clave.Trim + ",") And CONCEPTO.TipoConcepto.Trim = "P" And CONCEPTO.Total <> 0 And CONCEPTO.Totaliza Then
                    ' The parameter is multiplied as stored, with no division by 100. A factor of
                    ' 0.02 on a concept total of 1000 adds 20.
                    mCONCEPTOS.Item("2%SN").Total += CONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Copies the worker's disability, vacation and absence days into DINCAP, DVAC and DAUS,
        ' which the provision formulas read. It then clears CHEQ for card or cheque workers and
        ' TOTA for everyone else.
        Try
            '================================================================
            '188 NO CALCULADO INCAPACITADO(0/1)
            '================================================================

            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

#End Region

End Class
