' Fills the payroll concept totals for one worker: disability days, employer provisions (IMSS,
' INFONAVIT, aguinaldo, vacations, vacation premium, SAR), sums of perceptions, deductions, exempt
' and taxed amounts, net pay by payment type, and the 2% on payroll. Every method reads and writes
' the Total of entries in the shared concept collection, looked up by code. Several depend on
' totals other methods must fill first: provisions read DAUS, DINCAP, DNOM and DPEND, net pay
' reads PERC and DEDU, and EXDED/EXNDE read EXEN. Rates come from the global tables dbPORCIMSS,
' gdtREgPATRONALES and dbTIPOSINTEGRACION and from gPARAMS02. Each method catches any exception,
' shows it in a message box and keeps whatever totals it had already written.
Imports LORVAVEX.ESPIRIT.CALCULO.REGLAS
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_RSA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Chooses between a captured figure and the worker's own count. A nonzero Cap1, or a Cap1
    ''' flagged as Capturado, wins. So a capture of 0 marked Capturado forces DINCAP to 0 even when
    ''' the worker record holds, say, 3 disability days.
    ''' </summary>
    Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado Then
                    'v2.1.14.3
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the employer IMSS provision as the sum of eight parts. Each part is a daily base
    ''' times a day count times a rate taken as a percentage. The IV and CV parts are also stored on
    ''' their own under PROIV and PROCV.
    ''' </summary>
    Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim UnPeriodo As CLS_PERIODO = mPERIODO
            Dim UnConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim vSMGDF As Double
            Dim v3SMGDF As Double
            Dim v25SMGDF As Double
            vSMGDF = gPARAMS02.SalarioMinimoDf ' SMGDF
            ' Salaries are compared with these two multiples of the minimum wage. Above 3 times,
            ' an extra surplus fee applies. At or above 25 times, the IV, CV and APINF bases stop
            ' following the salary.
            v25SMGDF = vSMGDF * 25
            v3SMGDF = vSMGDF * 3


            'RAZON CUOTA FIJA RCF
            Dim wCFP As Double
            Dim wCPP As Double
            Dim wPDP As Double
            Dim wCRPP As Double
            Dim wIVP As Double
            Dim wRTP As Double
            Dim wGUARD As Double
            Dim wIVST As Double
            Dim wCVP As Double
            Dim wAPINF As Double

            Dim UnDataRow() As DataRow
            Dim BRow As DataRow
            ' This takes the newest rate row dated on or before the period's final date. With
            ' no row, every rate stays 0 and all parts below come out 0.
            UnDataRow = dbPORCIMSS.Select("FECHA<='" & UnPeriodo.FechaFinal & "'", "FECHA DESC")
            If UnDataRow.Length > 0 Then
                BRow = UnDataRow(0)
                wCFP = BRow.Item("cfp")
                wCPP = BRow.Item("cpp")
                wPDP = BRow.Item("pdp")
                wCRPP = BRow.Item("crpp")
                wIVP = BRow.Item("ivp")
                wGUARD = BRow.Item("guard")
                wIVST = BRow.Item("ivst")
                wRTP = IIf(Not IsDBNull(BRow.Item("retiro")), BRow.Item("retiro"), 0)
                wCVP = IIf(Not IsDBNull(BRow.Item("cvp")), BRow.Item("cvp"), 0)
                wAPINF = IIf(Not IsDBNull(BRow.Item("APINF")), BRow.Item("APINF"), 0)
            End If

            Dim wDAUS As Integer
            '' Saco los dias con faltas que no son nomina pendiente NOMPEND

            Dim wDINCAP As Integer
            ' DAUS and DINCAP must already hold this period's values. Their totals are converted
            ' to Integer here, so fractional days are rounded to whole days.
            wDAUS = UnConceptos.Item("DAUS").Total
            wDINCAP = UnConceptos.Item("DINCAP").Total

            Dim wRTA As Double
            'RIESGO DE TRABAJO RTA
            Dim UnDataRow2() As DataRow
            Dim BRow2 As DataRow
            ' The employer risk rate is taken from the first row for the worker's key. With no row
            ' the rate is 0, which zeroes the risk part wRTPM.
            UnDataRow2 = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If UnDataRow2.Length > 0 Then
                BRow2 = UnDataRow2(0)
                wRTA = BRow2.Item("RIESGO_TRABAJO")
            Else
                wRTA = 0
            End If


            Dim wCFPM, wCPPE, wPDPM, wCRPPM, wRTPM As Double


            ' The fixed quota is based on the minimum wage, not the salary, for the period days
            ' minus disability days. With vSMGDF 100, Dias 15, DINCAP 2 and cfp 20, it is 100 × 13
            ' × 0.20 = 260.
            wCFPM = ((vSMGDF * (UnPeriodo.Dias - wDINCAP)) * (wCFP / 100))

            ' Only the part of the integrated salary above 3 minimum wages is charged. With vSMGDF
            ' 100 and SueldoIntegrado 400, the surplus is 400 − 300 = 100 per day. A salary
            ' exactly at 300 gives no surplus.
            If mTRABAJADOR.SueldoIntegrado > v3SMGDF Then
                wCPPE = ((mTRABAJADOR.SueldoIntegrado - v3SMGDF) * (UnPeriodo.Dias - wDINCAP)) * (wCPP / 100)
            Else
                wCPPE = 0
            End If

            ' These two parts, like the two above, subtract only disability days. Absence days
            ' (DAUS) still count here but are removed from the risk, IV, daycare and CV parts
            ' below.
            wPDPM = mTRABAJADOR.SueldoIntegrado * (UnPeriodo.Dias - wDINCAP) * (wPDP / 100)
            wCRPPM = mTRABAJADOR.SueldoIntegrado * (UnPeriodo.Dias - wDINCAP) * (wCRPP / 100)

            ' The risk part uses the worker-specific rate found above, not a rate from dbPORCIMSS.
            ' It counts the period days minus both disability and absence days.
            wRTPM = mTRABAJADOR.SueldoIntegrado * (UnPeriodo.Dias - (wDINCAP + wDAUS)) * (wRTA / 100)

            Dim wIVPM, wGUARDM, wCVPM, wAPINFM As Double

            ' At or above 25 minimum wages, the daily base becomes vSMGDF times the ivst column,
            ' whatever the salary is. Below that, the integrated salary is used directly.
            If mTRABAJADOR.SueldoIntegrado >= v25SMGDF Then
                wIVPM = (vSMGDF * wIVST) * (UnPeriodo.Dias - (wDINCAP + wDAUS)) * (wIVP / 100)
            Else
                wIVPM = mTRABAJADOR.SueldoIntegrado * (UnPeriodo.Dias - (wDINCAP + wDAUS)) * (wIVP / 100)
            End If

            wGUARDM = mTRABAJADOR.SueldoIntegrado * (UnPeriodo.Dias - (wDINCAP + wDAUS)) * (wGUARD / 100)

            If mTRABAJADOR.SueldoIntegrado >= v25SMGDF Then
                wCVPM = (vSMGDF * wIVST) * (UnPeriodo.Dias - (wDINCAP + wDAUS)) * (wCVP / 100)
                ' APINF counts days from DNOM plus DPEND instead of the period days less
                ' disability and absences. Those two concepts must already hold their totals.
                wAPINFM = (vSMGDF * wIVST) * (UnConceptos.Item("DNOM").Total + UnConceptos.Item("DPEND").Total) * (wAPINF / 100)
            Else
                wCVPM = mTRABAJADOR.SueldoIntegrado * (UnPeriodo.Dias - (wDINCAP + wDAUS)) * (wCVP / 100)
                wAPINFM = mTRABAJADOR.SueldoIntegrado * (UnConceptos.Item("DNOM").Total + UnConceptos.Item("DPEND").Total) * (wAPINF / 100)
            End If

            'llena CONCEPTOS
            UnConceptos.Item("PROIV").Total = wIVPM
            ' PROIV and PROCV receive the same values that are added into PIMSP below, so they are
            ' a breakdown of part of that sum.
            UnConceptos.Item("PROCV").Total = wCVPM

            Dim PIMSP As Double
            ' Day counts are not clamped. If disability plus absence days exceed Dias, the
            ' day-based parts turn negative and reduce the total.
            PIMSP = wCFPM + wCPPE + wPDPM + wCRPPM + wRTPM + wIVPM + wGUARDM + wCVPM

            UnConceptos.Item("PIMSP").Total = PIMSP

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes INFONAVIT as 5% of the integrated salary over the period days less absence days.
    ''' Disability days are not subtracted here. With salary 500, Dias 15 and DAUS 1, it is 500 × 14
    ''' × 0.05 = 350.
    ''' </summary>
    Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mTRABAJADOR


                Dim wDAUS As Integer
                With mCONCEPTOS
                    wDAUS = .Item("DAUS").Total

                    .Item("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - wDAUS) * 0.05

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Provisions the year-end bonus. The bonus days for the worker's type and seniority are spread
    ''' over 365 and applied to the paid days (DNOM + DPEND) at the daily salary, not the integrated
    ''' one.
    ''' </summary>
    Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS

                Dim vANTIG As Integer

                ' Seniority counts completed anniversaries plus one. Hired in December with
                ' the period ending the next January gives 0 + 1 = 1. With no matching row for
                ' type and seniority, the provision stays 0.
                vANTIG = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1 ' añadi la comparacion mas uno por que no estaban saliendo bien los datos v2.0.7.1

                Dim wPROVPM As Double
                wPROVPM = 0

                'Antigüedad
                Dim UnDataRow() As DataRow
                Dim BRow As DataRow

                'con la nueva base de datos se cambio la columna de antiguedad por anios
                UnDataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & vANTIG & "'")
                If UnDataRow.Length > 0 Then
                    BRow = UnDataRow(0)

                    ' With 15 bonus days, DNOM 14, DPEND 1 and daily salary 300, the result is 15
                    ' / 365 × 15 × 300 ≈ 184.93. CInt rounds the table's day count to a whole
                    ' number first.
                    wPROVPM = ((CInt(BRow.Item("dias_aguinaldo")) / 365) * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario)

                End If

                'llena CONCEPTOS
                .Item("PROAG").Total = wPROVPM

            End With

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    'V2.0.5.70 02/MARZO/2011
    Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Uses the same seniority lookup and formula as the PROAG provision, but writes its result
        ' to AGUI. The two totals therefore come out equal for the same inputs.
        Try


            With mCONCEPTOS

                Dim vANTIG As Integer

                vANTIG = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1 ' añadi la comparacion mas uno por que no estaban saliendo bien los datos v2.0.7.1

                Dim wPROVPM As Double
                wPROVPM = 0

                'Antigüedad
                Dim UnDataRow() As DataRow
                Dim BRow As DataRow

                'con la nueva base de datos se cambio la columna de antiguedad por anios
                UnDataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & vANTIG & "'")
                ' When no row matches the type and seniority, AGUI is still overwritten, with 0,
                ' rather than left at its previous value.
                If UnDataRow.Length > 0 Then
                    BRow = UnDataRow(0)

                    wPROVPM = ((CInt(BRow.Item("dias_aguinaldo")) / 365) * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario)

                End If

                'llena CONCEPTOS
                .Item("AGUI").Total = wPROVPM

            End With

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Provisions vacations like the bonus provisions, but with the row's dias_vacaciones. With 12
    ''' vacation days, 15 paid days and daily salary 300, it gives 12 / 365 × 15 × 300 ≈ 147.95.
    ''' With no matching row, PVAC becomes 0.
    ''' </summary>
    Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim ANTIG As Integer

                ANTIG = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1 ' añadi la comparacion mas uno por que no estaban saliendo bien los datos v2.0.7.1

                Dim wPROVPM As Double
                wPROVPM = 0

                ''Antigüedad
                Dim UnDataRow() As DataRow
                Dim BRow As DataRow
                'OJO !!
                'wVACAC en Tabla antigua se guarda como dias_vacaciones

                UnDataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANTIG & "'")
                If UnDataRow.Length > 0 Then
                    BRow = UnDataRow(0)
                    wPROVPM = ((CInt(BRow.Item("dias_vacaciones")) / 365) * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario)
                End If

                'llena CONCEPTOS
                .Item("PVAC").Total = wPROVPM

            End With
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the row's porcentaje_prima, as a percentage, to the same vacation provision computed
    ''' for PVAC. With 12 vacation days, 15 paid days, daily salary 300 and a 25% premium, it gives
    ''' about 147.95 × 0.25 ≈ 36.99.
    ''' </summary>
    Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim ANTIG As Integer

                ANTIG = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1 ' añadi la comparacion mas uno por que no estaban saliendo bien los datos v2.0.7.1

                Dim wPROVPV As Double
                wPROVPV = 0

                ''Antigüedad
                Dim UnDataRow() As DataRow
                Dim BRow As DataRow

                'OJO !!
                'wVACAC en Tabla antigua se guarda como dias_vacaciones

                UnDataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANTIG & "'")
                If UnDataRow.Length > 0 Then
                    BRow = UnDataRow(0)
                    Dim wVACAC As Integer
                    ' Assigning the column to an Integer rounds any fractional vacation days
                    ' before they are divided by 365.
                    wVACAC = BRow.Item("dias_vacaciones")
                    Dim wPRIMVAC As Double

                    wPRIMVAC = BRow.Item("porcentaje_prima")
                    wPROVPV = ((wVACAC / 365) * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario) * (wPRIMVAC / 100)

                End If

                'llena CONCEPTOS
                .Item("PROPV").Total = wPROVPV

            End With
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes SAR as 2% of the integrated salary over the period days less absence days, with
    ''' disability days not subtracted. With salary 500, Dias 15 and DAUS 1, it is 500 × 14 × 0.02 =
    ''' 140.
    ''' </summary>
    Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS


                Dim wDAUS As Integer

                wDAUS = .Item("DAUS").Total

                .Item("SAR").Total = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - wDAUS) * 0.02
            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function




    Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim UnConcepto As CLS_CONCEPTO
        Try
            ' The reset is needed because the loop adds with +=. Without it, running the method
            ' twice would double PERC.
            mCONCEPTOS("PERC").Total = 0

            For Each UnConcepto In mCONCEPTOS
                ' Only perceptions (type "P" after trimming) that have Totaliza set are added.
                ' Every other concept is skipped.
                If UnConcepto.TipoConcepto.Trim = "P" And UnConcepto.Totaliza Then
                    mCONCEPTOS("PERC").Total += UnConcepto.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim UnConcepto As CLS_CONCEPTO
        Try


            ' Like PERC, DEDU is cleared before accumulating so that repeated runs do not stack
            ' up. Only type "D" concepts with Totaliza set count.
            mCONCEPTOS("DEDU").Total = 0

            For Each UnConcepto In mCONCEPTOS
                If UnConcepto.TipoConcepto.Trim = "D" And UnConcepto.Totaliza Then
                    mCONCEPTOS("DEDU").Total += UnConcepto.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net pay is PERC minus DEDU, so both must be summed first. It goes to CHEQ for card or cheque
    ''' payment and to TOTA for cash, and the other field is set to 0. Any other payment type leaves
    ''' both untouched.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ").Total = .Item("PERC").Total - .Item("DEDU").Total
                    .Item("TOTA").Total = 0
                End With
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                    .Item("CHEQ").Total = 0
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    'Agregado el 06/06/2011
    Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' For card or cheque, CHEQ1 subtracts only concepts 51, 59, 65 and REDO from PERC, not
            ' the full DEDU. For any other payment type, CHEQ1 keeps its previous value.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Unlike the net-pay method above, this sets TOTA only and does not clear CHEQ.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim UnConcepto As CLS_CONCEPTO
        Dim wTotalLegal As Double
        Try


            ' The sum restarts from a local 0 on each call. Every concept's Exento is added, with
            ' no filter on type or Totaliza.
            wTotalLegal = 0
            For Each UnConcepto In mCONCEPTOS
                wTotalLegal += UnConcepto.Exento
            Next
            'llena CONCEPTOS

            mCONCEPTOS("EXEN").Total = wTotalLegal

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'V2.0.5.9 15/OCT/2010 , en enero en la tabla PARAM02 le deje en 100 % por lo que ya no tenia que calcularlo por lo basico
        Try


            With mCONCEPTOS
                ' FactorSubcidio is a percentage that splits EXEN into a deductible and a
                ' non-deductible part. With EXEN 1000 and a factor of 60, EXDED gets 600 and EXNDE
                ' gets 400. A factor of 0 skips the split, and both concepts keep their earlier
                ' totals.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim wPLegal As Double
                    Dim wDedBasico As Double
                    Dim wNoDedBasico As Double

                    wPLegal = gPARAMS02.FactorSubcidio / 100

                    wDedBasico = .Item("EXEN").Total * wPLegal

                    wNoDedBasico = .Item("EXEN").Total - wDedBasico

                    'llena CONCEPTOS
                    .Item("EXDED").Total = wDedBasico
                    .Item("EXNDE").Total = wNoDedBasico

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim UnConcepto As CLS_CONCEPTO
        Dim wTotalReglamento1 As Double
        Dim wTotalReglamento2 As Double
        Dim wTotalReglamento72 As Double

        Try

            wTotalReglamento1 = 0
            wTotalReglamento2 = 0
            wTotalReglamento72 = 0
            For Each UnConcepto In mCONCEPTOS

                ' Taxed amounts are grouped by regulation code: 80 goes to PGR1, 86 to PGR2 and 79
                ' to PGR3. Concepts with any other code are ignored, and type and Totaliza are not
                ' checked.
                Select Case UnConcepto.Reglamento
                    Case 80
                        wTotalReglamento1 += UnConcepto.Gravado 'deberia existir un campo en Conceptos que guarde la importancia del concepto en base al reglamento
                    Case 86
                        wTotalReglamento2 += UnConcepto.Gravado
                    Case 79
                        wTotalReglamento72 += UnConcepto.Gravado

                End Select

            Next

            'llena CONCEPTOS

            mCONCEPTOS("PGR1").Total = wTotalReglamento1
            mCONCEPTOS("PGR2").Total = wTotalReglamento2
            mCONCEPTOS("PGR3").Total = wTotalReglamento72
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim UnConcepto As CLS_CONCEPTO
        Dim CLAVE As String
        Try


            ' Cleared first for the same reason as PERC, since the loop accumulates into 2%SN.
            mCONCEPTOS("2%SN").Total = 0

            For Each UnConcepto In mCONCEPTOS
                ' Both the key and the list are wrapped in commas, and spaces are stripped from
                ' the list. The list "A1, B2," becomes ",A1,B2,", so key B2 is searched as ",B2,"
                ' and found, while key B is searched as ",B," and not found.
                CLAVE = UnConcepto.Clave.Trim & ","
                ' Each key is searched between commas, so every entry in Conceptos2pSn,
                ' including the last, must end in a comma. The factor is multiplied as is,
                ' unlike the /100 percentages elsewhere in this class.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & CLAVE) And UnConcepto.TipoConcepto.Trim = "P" And UnConcepto.Total <> 0 And UnConcepto.Totaliza Then
                    mCONCEPTOS("2%SN").Total += UnConcepto.Total * gPARAMS02._2PorcientoSobreNomina
                End If
            Next


        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Handles a worker whose pay is not computed because of disability. It copies the worker's
    ''' disability, vacation and absence days into their concepts and zeroes the payout field.
    ''' </summary>
    Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo

            ' Card or cheque zeroes CHEQ. Every other payment type, including a blank one, zeroes
            ' TOTA. This is broader than the net-pay method, which acts on cash only.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function


End Class
