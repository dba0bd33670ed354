' Payroll formula functions, each taking a worker, a period and the period's concept collection,
' reading totals of other concepts and writing results back into named concept totals. Inputs also
' come from global tables and parameters: the latest contribution-rate row in dbPORCIMSS, the
' worker's row in gdtREgPATRONALES, the seniority row in dbTIPOSINTEGRACION, and factors and
' concept lists in gPARAMS02. Call order matters because later formulas read earlier results.
' c_NO_CALCULADO_INCAPACITADO fills DINCAP and DAUS before the provisions use them. PERC and DEDU
' must be summed before the net-pay formulas, and EXEN before c_EXEN_DEDUCIBLE_. Every function
' catches its exception and shows it in a message box, so the concepts it had not yet written keep
' their previous totals.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MINETRA.COMMON.MODULOS

Partial Public Class CLS_DRYCLEAN
    Implements I_FORMULARIO
#Region " NOMINA   "
    ''' <summary>
    ''' Adds eight contribution components into PIMSP, and also stores two of them separately in
    ''' PROIV and PROCV. The first four components use the period days less incapacity days. The
    ''' last four also subtract absence days, and RTT uses the worker's own risk rate.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim salario_minimo,
                smg,
                salario_minimo_tres As Double

            salario_minimo = gPARAMS02.SalarioMinimoDf
            ' Both thresholds are multiples of the daily minimum. With a minimum of 100, smg is
            ' 2500 and salario_minimo_tres is 300.
            smg = salario_minimo * 25
            salario_minimo_tres = salario_minimo * 3

            Dim cfp,
                cpp,
                pdp,
                crpp,
                rt,
                ivp,
                guard,
                ivst,
                cvp,
                APINF As Double

            Dim rows() As DataRow
            ' Sorting by FECHA descending and taking the first row picks the most recent rate set
            ' dated no later than now. If no row qualifies, every rate stays 0 and only RTT can be
            ' nonzero.
            rows = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            If rows.Length > 0 Then
                With rows(0)
                    cfp = .Item("cfp")
                    cpp = .Item("cpp")
                    pdp = .Item("pdp")
                    crpp = .Item("crpp")
                    ivp = .Item("ivp")
                    guard = .Item("guard")
                    ivst = .Item("ivst")
                    Dim retiros As Double
                    ' Only retiro, cvp and APINF fall back to 0 on DBNull. The other columns are
                    ' assigned directly, so a DBNull in them throws, and the catch block then
                    ' skips every write below.
                    retiros = IIf(IsDBNull(.Item("retiro")) = False, .Item("retiro"), 0)
                    cvp = IIf(IsDBNull(.Item("cvp")) = False, .Item("cvp"), 0)
                    APINF = IIf(IsDBNull(.Item("APINF")) = False, .Item("APINF"), 0)
                End With
            End If

            Dim dias_aus_enf, dias_inca As Integer

            ' Concept totals are Doubles, and assigning them to Integer rounds them to whole days.
            ' These values are only meaningful once c_NO_CALCULADO_INCAPACITADO has filled them
            ' for the worker.
            dias_aus_enf = conceptos("DAUS").Total
            dias_inca = conceptos("DINCAP").Total

            ' The risk rate is looked up by worker key. With no matching row, rt is 0 and RTT
            ' contributes nothing.
            rows = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If rows.Length > 0 Then
                With rows(0)
                    rt = .Item("RIESGO_TRABAJO")
                End With
            Else
                rt = 0
            End If

            Dim CFPT, CPPT, PDPT, CRPPT, RTT, IVPT As Double

            ' This component is based on the minimum, not on the worker's salary. With a minimum
            ' of 100, 15 days, 1 incapacity day and cfp 20, it is 100 × 14 × 0.20 = 280.
            CFPT = salario_minimo * (mPERIODO.Dias - dias_inca) * (cfp / 100)
            ' Only the part of the integrated salary above three minimums is charged. A salary of
            ' 500 with a minimum of 100 gives (500 − 300) × days × cpp/100, and a salary of 300 or
            ' less gives 0.
            If mTRABAJADOR.SueldoIntegrado > salario_minimo_tres Then
                CPPT = (mTRABAJADOR.SueldoIntegrado - salario_minimo_tres) * (mPERIODO.Dias - dias_inca) * (cpp / 100)
            Else
                CPPT = 0
            End If

            PDPT = (mTRABAJADOR.SueldoIntegrado) * (mPERIODO.Dias - dias_inca) * (pdp / 100)
            CRPPT = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - dias_inca) * (crpp / 100))
            ' From here on, the working days exclude both incapacity and absence. With 15 days, 1
            ' incapacity day and 2 absence days, the multiplier is 12.
            RTT = (mTRABAJADOR.SueldoIntegrado) * (mPERIODO.Dias - (dias_inca + dias_aus_enf)) * (rt / 100)
            ' At or above 25 minimums, the daily base becomes salario_minimo × ivst instead of the
            ' salary. With a minimum of 100 and an ivst of 25, a worker earning 3000 is charged on
            ' 2500.
            If mTRABAJADOR.SueldoIntegrado >= smg Then
                IVPT = salario_minimo * ivst * (mPERIODO.Dias - (dias_inca + dias_aus_enf)) * (ivp / 100)
            Else
                IVPT = (mTRABAJADOR.SueldoIntegrado) * (mPERIODO.Dias - (dias_inca + dias_aus_enf)) * (ivp / 100)
            End If

            Dim GUARDT As Double
            GUARDT = (mTRABAJADOR.SueldoIntegrado) * (mPERIODO.Dias - (dias_inca + dias_aus_enf)) * (guard / 100)

            Dim CVPT As Double
            ' CVPT uses the same 25-minimum cap and the same day count as IVPT, but applies the
            ' cvp rate instead.
            If mTRABAJADOR.SueldoIntegrado >= smg Then
                CVPT = (salario_minimo * ivst * (mPERIODO.Dias - (dias_inca + dias_aus_enf)) * (cvp / 100))

                Dim base_imss_monto,
                    pend As Double

                base_imss_monto = conceptos("DNOM").Total
                pend = conceptos("DPEND").Total

                Dim cp As Double
                cp = APINF / 100

            Else
                CVPT = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (dias_inca + dias_aus_enf)) * (cvp / 100))
                Dim base_imss_monto,
                    pend As Double

                base_imss_monto = mTRABAJADOR.SueldoIntegrado

                pend = conceptos("DNOM").Total
                pend = conceptos("DPEND").Total

                Dim cp As Double
                cp = APINF / 100
            End If

            ' Only these two components are kept as their own concepts. The other six reach the
            ' payroll only through the PIMSP sum.
            conceptos("PROIV").Total = IVPT
            conceptos("PROCV").Total = CVPT

            conceptos("PIMSP").Total = CFPT + CPPT + PDPT + CRPPT + RTT + IVPT + GUARDT + CVPT
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Computes 5% of the integrated salary over the period days less absences, without subtracting
    ''' incapacity days. For example, 500 × (15 − 2) × 0.05 = 325.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim dias_aus_enf As Integer

            dias_aus_enf = conceptos("DAUS").Total

            conceptos("PINFP").Total = (trabajador.SueldoIntegrado * (mPERIODO.Dias - dias_aus_enf)) * 0.05
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
        Return Nothing
    End Function
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim rows() As DataRow
            Dim PROAG As Double

            ' AniosCumplidos is measured at the end of the period, not on the run date.
            Dim antiguedad As Integer
            ' Completed anniversaries plus 1. Hired 31 Dec with a period ending 1 Jan, antiguedad
            ' is 1. This value must match the antiguedad column in dbTIPOSINTEGRACION.
            antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso,
                                  mPERIODO.FechaFinal) + 1

            ' The seniority value is compared as a quoted string against the antiguedad column.
            ' The worker type is trimmed before the match. With no matching row, PROAG stays 0,
            ' and 0 is written to the concept.
            rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")

            If rows.Length > 0 Then
                ' The yearly entitlement in days is spread over the paid days DNOM plus DPEND at
                ' the daily salary. With 15 days, 14 + 1 paid days and a salary of 200, the result
                ' is 15/365 × 15 × 200 ≈ 123.29.
                PROAG = CInt(rows(0).Item("dias_aguinaldo")) / 365 * (conceptos("DNOM").Total + conceptos("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            conceptos("PROAG").Total = PROAG
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Uses the same lookup and formula as c_PROAG_PROVISION_AGUINALDO_, but writes the result to
    ''' AGUI. A change to one formula should be mirrored in the other.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim rows() As DataRow
            Dim AGUINALDO As Double

            Dim antiguedad As Integer
            antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso,
                                  mPERIODO.FechaFinal) + 1

            rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")

            If rows.Length > 0 Then
                AGUINALDO = CInt(rows(0).Item("dias_aguinaldo")) / 365 * (conceptos("DNOM").Total + conceptos("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            conceptos("AGUI").Total = AGUINALDO
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Uses the same seniority lookup as the year-end provision, but reads dias_vacaciones. A
    ''' missing row writes 0 to PVAC.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim rows() As DataRow
            Dim vacaciones As Double

            Dim antiguedad As Integer
            antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso,
                                  mPERIODO.FechaFinal) + 1

            rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")

            If rows.Length > 0 Then
                ' With 12 days, 15 paid days and a daily salary of 200, this gives 12/365 × 15 ×
                ' 200 ≈ 98.63.
                vacaciones = CInt(rows(0).Item("dias_vacaciones")) / 365 * (conceptos("DNOM").Total + conceptos("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            conceptos("PVAC").Total = vacaciones
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Equal to the PVAC amount scaled by the row's porcentaje_prima. It is computed independently,
    ''' so it does not depend on PVAC having run.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim rows() As DataRow
            Dim PROPV As Double

            Dim antiguedad As Integer
            antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso,
                                  mPERIODO.FechaFinal) + 1

            rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")

            If rows.Length > 0 Then
                Dim dias_vacaciones As Integer
                dias_vacaciones = rows(0).Item("dias_vacaciones")
                Dim porcentaje_prima As Double
                porcentaje_prima = rows(0).Item("porcentaje_prima")
                ' Continuing the PVAC example with a porcentaje_prima of 25, the result is 98.63 ×
                ' 0.25 ≈ 24.66.
                PROPV = dias_vacaciones / 365 * (conceptos("DNOM").Total + conceptos("DPEND").Total) * mTRABAJADOR.SueldoDiario * (porcentaje_prima / 100)
            End If

            conceptos("PROPV").Total = PROPV
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Computes 2% of the integrated salary over the period days less absences. For example, 500 ×
    ''' 13 × 0.02 = 130.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim dias_aus_enf As Integer

            dias_aus_enf = conceptos("DAUS").Total

            Dim SAR As Double

            SAR = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - dias_aus_enf) * 0.02

            conceptos("SAR").Total = SAR
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
        Return Nothing
    End Function

    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim csp As CLS_CONCEPTO

            ' PERC is reset first so that a repeated run does not add onto the previous sum. Only
            ' concepts of type P that are flagged Totaliza are counted.
            mCONCEPTOS("PERC").Total = 0
            For Each csp In mCONCEPTOS
                If csp.TipoConcepto.Trim = "P" And csp.Totaliza Then
                    mCONCEPTOS("PERC").Total += csp.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
        Return Nothing
    End Function
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim csp As CLS_CONCEPTO

            ' Same reset-then-sum pattern as PERC, restricted to concepts of type D that are
            ' flagged Totaliza.
            mCONCEPTOS("DEDU").Total = 0
            For Each csp In mCONCEPTOS
                If csp.TipoConcepto.Trim = "D" And csp.Totaliza Then
                    mCONCEPTOS("DEDU").Total += csp.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Net pay is PERC − DEDU, so both sums must already be current. It goes to CHEQ for card or
    ''' cheque payment and to TOTA for cash, and the other concept is zeroed. Any other TipoPago
    ''' leaves both untouched.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim nele As Double = conceptos("PERC").Total - conceptos("DEDU").Total
            ' The payment type is trimmed and upper-cased before comparing, so "cheque " matches
            ' CHEQUE.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or
               UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                conceptos("CHEQ").Total = nele
                conceptos("TOTA").Total = 0
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                conceptos("TOTA").Total = nele
                conceptos("CHEQ").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
        Return Nothing

    End Function
    ''' <summary>
    ''' Same routing as c_CHEQ_NOMINA_ELECTRONICA_, but it also passes the net amount to
    ''' CLS_CONCEPTO.CreaSobreGiro when there are deductions.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim nele As Double = conceptos("PERC").Total - conceptos("DEDU").Total
            ' When DEDU is zero, both CreaSobreGiro and the SGIRO update are skipped, and SGIRO
            ' keeps whatever it held before.
            If conceptos("DEDU").Total <> 0 Then
                CLS_CONCEPTO.CreaSobreGiro(trabajador.Clave.Trim, periodo.SecuenciaActual, nele, periodo.Clave.Trim)
                If nele < 0 Then
                    Dim sgiro As Double
                    ' A negative net is stored as a positive amount, so a net of −150 sets SGIRO
                    ' to 150. A zero or positive net sets it to 0.
                    sgiro = nele * -1
                    conceptos("SGIRO").Total = sgiro
                Else
                    conceptos("SGIRO").Total = 0
                End If
            End If
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or
               UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                conceptos("CHEQ").Total = nele
                conceptos("TOTA").Total = 0
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                conceptos("TOTA").Total = nele
                conceptos("CHEQ").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
        Return Nothing

    End Function
    ''' <summary>
    ''' For card or cheque payment only, CHEQ1 is PERC minus the totals of concepts 51, 59, 65 and
    ''' REDO, rather than minus DEDU. For other payment types, CHEQ1 is not written.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or
               UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                conceptos("CHEQ1").Total = conceptos("PERC").Total - (conceptos("51").Total + conceptos("59").Total + conceptos("65").Total + conceptos("REDO").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
        Return Nothing

    End Function
    ''' <summary>
    ''' Writes the cash net only for EFECTIVO. Unlike the net-pay formulas above, it never zeroes
    ''' CHEQ.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                conceptos("TOTA").Total = conceptos("PERC").Total - conceptos("DEDU").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Sums the Exento amount of every concept in the collection, with no filter on type or
    ''' Totaliza. EXEN is then overwritten with the new sum rather than added to.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim csp As CLS_CONCEPTO
            Dim tot As Double
            tot = 0
            For Each csp In mCONCEPTOS
                tot += csp.Exento
            Next
            mCONCEPTOS("EXEN").Total = tot
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Splits EXEN by the FactorSubcidio percentage, so it needs c_EXEN_EXENTOS_NOMINA_ to have run
    ''' first. EXEN 1000 with a factor of 30 gives EXDED 300 and EXNDE 700. A factor of 0 leaves
    ''' both concepts unchanged.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cp As Double
            Dim exded, exnde As Double

            If gPARAMS02.FactorSubcidio <> 0 Then
                cp = gPARAMS02.FactorSubcidio / 100
                exded = conceptos("EXEN").Total * cp
                exnde = conceptos("EXEN").Total - exded
                conceptos("EXDED").Total = exded
                conceptos("EXNDE").Total = exnde
            End If
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim csp As CLS_CONCEPTO
            Dim tot1, tot2, tot3 As Double
            tot1 = 0
            tot2 = 0
            tot3 = 0
            ' Concepts whose Reglamento matches none of the three cases are ignored. Each run
            ' overwrites PGR1 to PGR3 rather than adding to them.
            For Each csp In mCONCEPTOS
                Select Case csp.Reglamento
                    Case 80 'P
                        tot1 += csp.Gravado
                    Case 86 'D
                        tot2 += csp.Gravado
                    Case 79 'O
                        tot3 += csp.Gravado
                End Select
            Next
            mCONCEPTOS("PGR1").Total = tot1
            mCONCEPTOS("PGR2").Total = tot2
            mCONCEPTOS("PGR3").Total = tot3
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim csp As CLS_CONCEPTO
            Dim targeta As String

            ' All three accumulators are reset before the loop so that reruns do not double them.
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0
            For Each csp In mCONCEPTOS
                ' Appending a comma to the key and prefixing the list with one makes the search
                ' require a list entry that ends where the key ends. This keeps key A from
                ' matching entry AB.
                targeta = csp.Clave.Trim & ","
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & targeta) > 0 And csp.TipoConcepto.Trim = "P" And csp.Total <> 0 And csp.Totaliza Then
                    ' The payroll tax adds the concept total times the parameter factor, and the
                    ' base B2%N collects the untaxed total. A total of 1000 with a factor of 0.02
                    ' adds 20 and 1000.
                    mCONCEPTOS("2%SN").Total += csp.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += csp.Total
                End If

                ' The IETU list is matched on whole entries, with no type, Totaliza or zero filter.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & csp.Clave.Trim & ",") > 0 Then
                    mCONCEPTOS("BIETU").Total += csp.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies the worker's incapacity, vacation and absence days into DINCAP, DVAC and DAUS, which
    ''' the IMSS, INFONAVIT and SAR formulas later read. It also zeroes the net-pay concept for the
    ''' payment type.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo

            ' Card and cheque workers have CHEQ cleared. Every other payment type, including
            ' unrecognised ones, has TOTA cleared instead.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or
               UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

#End Region
End Class
