' Runs payroll formulas for one worker in one period. Every function reads and writes the Total of
' keyed entries in the shared concepts collection, and some also use global rate tables and
' parameters. Day counts such as DINCAP, DAUS, DVIG, DVAC and DPEND feed the employer provisions
' (IMSS, INFONAVIT, SAR, year-end bonus, vacation and premium). PERC and DEDU then sum the flagged
' concepts, and CHEQ, CHEQ1 or TOTA turn those sums into net pay, so the caller must run producers
' before consumers. Each function catches any exception, shows its text in a message box and
' returns normally, keeping whatever it had already written.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports MINETRA.APPLICATION
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_JALSARA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Copies the worker's rest-day count into DDESC unchanged, with no adjustment for the period.
    ''' </summary>
    Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            mCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured value takes priority over the worker's own count when Cap1 is nonzero or the
    ''' Capturado flag is set. In that case it is also subtracted in place from DVIG, so DVIG must
    ''' already be filled. Example: Cap1 = 3 and DVIG = 15 gives DINCAP 3 and DVIG 12. Without a
    ''' capture, DINCAP takes DiasIncapacidad and DVIG is left alone.
    ''' </summary>
    Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If (.Item("DINCAP").Cap1 <> 0) Or .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                    .Item("DVIG").Total -= (.Item("DINCAP").Cap1)
                Else
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the employer IMSS provision branch by branch from the newest rate row, the worker's
    ''' risk rate and the integrated salary. It stores two of the branches separately in PROIV and
    ''' PROCV and their full sum in PIMSP. DAUS and DINCAP must be computed first.
    ''' </summary>
    Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim fPeriodo As CLS_PERIODO = mPERIODO
            Dim fConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Some branches compare the integrated salary with 3 and 25 minimum wages, both
            ' derived from the global minimum wage.
            Dim salario_minimo As Double = gPARAMS02.SalarioMinimoDf
            Dim salario_minimo_x_25 As Double = salario_minimo * 25
            Dim salario_minimo_x_3 As Double = salario_minimo * 3
            Dim cuota_fija_patronal As Double, cuota_patronal_por As Double, pensionados_patronal_por As Double
            Dim cuota_retiro_patronal_por As Double, riesgo_trabajo_por As Double, invalidez_vida_patronal_por As Double
            Dim invalidez_vida_salario_trabajadores As Double, guarderia_patronal_por As Double
            Dim invalidez_vida_pat_pasivo_por As Double, cesantia_vejez_pat_pasivo_por As Double, retiro As Double, cuota_vivienda_patronal_por As Double

            ' Takes the newest rate row dated on or before the period's end. With no row, every rate stays 0
            ' and every contribution below comes out 0.
            Dim rowS() As DataRow = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
            Dim rowSs As DataRow
            If rowS.Length > 0 Then
                rowSs = rowS(0)
                cuota_fija_patronal = rowSs("cfp")
                cuota_patronal_por = rowSs("cpp")
                pensionados_patronal_por = rowSs("pdp")
                cuota_retiro_patronal_por = rowSs("crpp")
                invalidez_vida_patronal_por = rowSs("ivp")
                guarderia_patronal_por = rowSs("guard")
                invalidez_vida_salario_trabajadores = rowSs("ivst")
                ' The last three rates can be null in the table, so DBNull is turned into 0. The
                ' earlier columns are assigned directly, so a null there throws and ends the
                ' function through the Catch.
                retiro = IIf(Not IsDBNull(rowSs("retiro")), rowSs("retiro"), 0)
                cuota_vivienda_patronal_por = IIf(Not IsDBNull(rowSs("cvp")), rowSs("cvp"), 0)
                invalidez_vida_pat_pasivo_por = IIf(Not IsDBNull(rowSs("APINF")), rowSs("APINF"), 0)
            End If

            ' Assigning a Double Total to an Integer under Option Strict Off rounds to the nearest
            ' even integer, so 2.5 days becomes 2.
            Dim dias_ausentimo As Integer = fConceptos("DAUS").Total
            Dim dias_incapacidad As Integer = fConceptos("DINCAP").Total

            ' The work-risk rate comes from the worker's employer-register row. A worker with no
            ' row gets a rate of 0, so that branch contributes nothing.
            rowS = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If rowS.Length > 0 Then
                rowSs = rowS(0)
                riesgo_trabajo_por = rowSs("RIESGO_TRABAJO")
            Else
                riesgo_trabajo_por = 0
            End If

            ' The fixed quota is based on the minimum wage, not the worker's salary, and counts
            ' only days without incapacity. Example: minimum 100, 15 days, 2 incapacity days and a
            ' rate of 20 give 100 * 13 * 0.20 = 260.
            Dim cuota_fija_patronal_det As Double = salario_minimo * (fPeriodo.Dias - dias_incapacidad) * (cuota_fija_patronal / 100)
            Dim cuota_patronal_por_det As Double
            ' Only the part of the salary above 3 minimum wages is charged. Example: salary 400
            ' and minimum 100 leave 100 per day, times 13 days, times the rate. A salary at or
            ' below the threshold gives 0.
            If mTRABAJADOR.SueldoIntegrado > salario_minimo_x_3 Then
                cuota_patronal_por_det = (mTRABAJADOR.SueldoIntegrado - salario_minimo_x_3) * (fPeriodo.Dias - dias_incapacidad) * (cuota_patronal_por / 100)
            Else
                cuota_patronal_por_det = 0
            End If

            Dim pensionados_patronal_por_det As Double = mTRABAJADOR.SueldoIntegrado * (fPeriodo.Dias - dias_incapacidad) * (pensionados_patronal_por / 100)
            Dim cuota_retiro_patronal_por_det As Double = mTRABAJADOR.SueldoIntegrado * (fPeriodo.Dias - dias_incapacidad) * (cuota_retiro_patronal_por / 100)
            ' From here on the branches also remove absence days, not just incapacity days, from
            ' the period's day count.
            Dim riesgo_trabajo_por_det As Double = mTRABAJADOR.SueldoIntegrado * (fPeriodo.Dias - (dias_incapacidad + dias_ausentimo)) * (riesgo_trabajo_por / 100)

            Dim invalidez_vida_patronal_por_det As Double
            ' At or above 25 minimum wages, the daily base becomes the minimum wage times the ivst
            ' factor from the rate row instead of the worker's salary.
            If mTRABAJADOR.SueldoIntegrado >= salario_minimo_x_25 Then
                invalidez_vida_patronal_por_det = salario_minimo * invalidez_vida_salario_trabajadores * (fPeriodo.Dias - (dias_incapacidad + dias_ausentimo)) * (invalidez_vida_patronal_por / 100)
            Else
                invalidez_vida_patronal_por_det = mTRABAJADOR.SueldoIntegrado * (fPeriodo.Dias - (dias_incapacidad + dias_ausentimo)) * (invalidez_vida_patronal_por / 100)
            End If

            Dim guarderia_patronal_por_det As Double = mTRABAJADOR.SueldoIntegrado * (fPeriodo.Dias - (dias_incapacidad + dias_ausentimo)) * (guarderia_patronal_por / 100)

            ' PROCV follows the same capped-base rule as the branch above, but applies the cvp
            ' rate.
            Dim invalidez_vida_pat_pasivo_por_det As Double
            If mTRABAJADOR.SueldoIntegrado >= salario_minimo_x_25 Then
                invalidez_vida_pat_pasivo_por_det = salario_minimo * invalidez_vida_salario_trabajadores * (fPeriodo.Dias - (dias_incapacidad + dias_ausentimo)) * (cuota_vivienda_patronal_por / 100)
                Dim lvalorVIG As Integer = fConceptos("DVIG").Total
                Dim lvalorVAC As Integer = fConceptos("DVAC").Total
                Dim lvalorPEND As Double = fConceptos("DPEND").Total

                Dim lPorcvig As Double = (fPeriodo.Dias - (dias_incapacidad + dias_ausentimo)) - (lvalorVIG + lvalorVAC + lvalorPEND)
                Dim Lvalorbase As Double = (salario_minimo * invalidez_vida_salario_trabajadores) * (lPorcvig) * (invalidez_vida_pat_pasivo_por / 100)
            Else
                invalidez_vida_pat_pasivo_por_det = mTRABAJADOR.SueldoIntegrado * (fPeriodo.Dias - (dias_incapacidad + dias_ausentimo)) * (cuota_vivienda_patronal_por / 100)
                Dim lvalorVIG As Integer = fConceptos("DVIG").Total
                Dim lvalorVAC As Integer = fConceptos("DVAC").Total
                Dim lvalorPEND As Double = fConceptos("DPEND").Total

                Dim lPorcvig As Double = (fPeriodo.Dias - (dias_incapacidad + dias_ausentimo)) - (lvalorVIG + lvalorVAC + lvalorPEND)
                Dim Lvalorbase As Double = (mTRABAJADOR.SueldoIntegrado) * (lPorcvig) * (invalidez_vida_pat_pasivo_por / 100)


            End If

            ' PROIV and PROCV hold the same amounts that are also included in the PIMSP sum.
            fConceptos("PROIV").Total = invalidez_vida_patronal_por_det
            fConceptos("PROCV").Total = invalidez_vida_pat_pasivo_por_det
            ' Every component is multiplied by a rate divided by 100, so the rate table stores
            ' percentages.
            fConceptos("PIMSP").Total = cuota_fija_patronal_det + cuota_patronal_por_det + pensionados_patronal_por_det + cuota_retiro_patronal_por_det + riesgo_trabajo_por_det + invalidez_vida_patronal_por_det + guarderia_patronal_por_det + invalidez_vida_pat_pasivo_por_det


        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The INFONAVIT provision is a fixed 5% of the integrated salary over the period's days minus
    ''' absences; incapacity days are not removed here. Example: 300 * (15 - 1) * 0.05 = 210. DAUS
    ''' must already be set.
    ''' </summary>
    Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim dias_ausentimo As Integer = .Item("DAUS").Total
                    .Item("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - dias_ausentimo) * 0.05
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function


    ' crea provisioin de aguinaldo
    Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Looks up the benefit row for the worker's type and seniority year. It then prorates the
        ' annual bonus days over the days that count (DVIG + DVAC + DPEND) at the daily salary.
        ' Example: 15 bonus days, 15 counted days and a daily salary of 200 give 15 / 365 * 15 *
        ' 200 ≈ 123.29.
        Try

            Dim fConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Seniority counts completed years, and 1 is added. Example: hired in December, with
            ' the period ending the next January, gives 0 + 1 = 1.
            Dim antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim rowS() As DataRow
            Dim row As DataRow
            Dim cpagui As Double

            ' The seniority number is concatenated into the filter as quoted text. If no row
            ' matches, the total stays at its default of 0 and PROAG is overwritten with 0.
            rowS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If rowS.Length > 0 Then
                row = rowS(0)
                ' The slash is floating-point division, so 15 / 365 keeps its fraction. CInt only
                ' rounds the table value.
                cpagui = CInt(row("dias_aguinaldo")) / 365 * (fConceptos("DVIG").Total + fConceptos("DVAC").Total + fConceptos("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            fConceptos("PROAG").Total = cpagui

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ' crea aguinaldo
    Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Uses the same lookup and formula as the bonus provision, with the same result for the
        ' same inputs, but writes it to AGUI.
        Try

            Dim fConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim rowS() As DataRow
            Dim row As DataRow
            Dim cpagui As Double

            rowS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If rowS.Length > 0 Then
                row = rowS(0)
                cpagui = CInt(row("dias_aguinaldo")) / 365 * (fConceptos("DVIG").Total + fConceptos("DVAC").Total + fConceptos("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            fConceptos("AGUI").Total = cpagui

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ' crea provision de las vacaciones
    Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Uses the same proration as the bonus provision, but with the annual vacation days from
        ' the benefit row. PVAC is 0 when no row matches.
        Try

            Dim fConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim rowS() As DataRow
            Dim row As DataRow
            Dim cpagui As Double

            rowS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If rowS.Length > 0 Then
                row = rowS(0)
                cpagui = CInt(row("dias_vacaciones")) / 365 * (fConceptos("DVIG").Total + fConceptos("DVAC").Total + fConceptos("DPEND").Total) * mTRABAJADOR.SueldoDiario

            End If

            fConceptos("PVAC").Total = cpagui

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ' crea provision de prima de vacaciones
    Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The vacation proration is further scaled by the premium percentage from the same row.
        ' Example: 12 vacation days, 15 counted days, a daily salary of 200 and 25% give 12 / 365
        ' * 15 * 200 * 0.25 ≈ 24.66.
        Try

            Dim fConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim rowS() As DataRow
            Dim row As DataRow
            Dim ppv As Double
            Dim cpv As Integer
            Dim cpagui As Double

            rowS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If rowS.Length > 0 Then
                row = rowS(0)
                ' CInt rounds a fractional vacation-day value before the proration, while the
                ' premium percentage keeps its decimals.
                cpv = CInt(row("dias_vacaciones"))
                ppv = CDbl(row("porcentaje_prima"))
                cpagui = cpv / 365 * (fConceptos("DVIG").Total + fConceptos("DVAC").Total + fConceptos("DPEND").Total) * mTRABAJADOR.SueldoDiario * (ppv / 100)

            End If

            fConceptos("PROPV").Total = cpagui

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The SAR provision is 2% of the integrated salary over the period's days minus absences.
    ''' Example: 300 * (15 - 1) * 0.02 = 84.
    ''' </summary>
    Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim sar As Double
                Dim dias_ausentimo As Integer = .Item("DAUS").Total
                sar = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - dias_ausentimo) * 0.02
                .Item("SAR").Total = sar
            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums the totals of every concept whose type is "P" and whose Totaliza flag is set.
    ''' </summary>
    Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim fConcepto As CLS_CONCEPTO
        Try


            ' PERC is cleared first because the loop adds with +=. Without this, rerunning the
            ' function would stack a new sum on the old one.
            mCONCEPTOS.Item("PERC").Total = 0
            For Each fConcepto In mCONCEPTOS
                If (fConcepto.TipoConcepto.Trim = "P") And (fConcepto.Totaliza) Then
                    mCONCEPTOS.Item("PERC").Total += fConcepto.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Mirrors the earnings sum, but for type "D" concepts.
    ''' </summary>
    Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim fConcepto As CLS_CONCEPTO
        Try


            mCONCEPTOS.Item("DEDU").Total = 0
            For Each fConcepto In mCONCEPTOS
                If (fConcepto.TipoConcepto.Trim = "D") And (fConcepto.Totaliza) Then
                    mCONCEPTOS.Item("DEDU").Total += fConcepto.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Net pay for card or cheque workers, matched case-insensitively after trimming, is PERC minus
    ''' DEDU. Example: 5000 - 1200 = 3800. For any other payment type, CHEQ keeps its previous
    ''' value. Both sums must be current before this runs.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            If (UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA") Or (UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE") Then
                With mCONCEPTOS
                    .Item("CHEQ").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For the same payment types, CHEQ1 subtracts only four specific concepts (51, 59, 65 and
    ''' REDO) from PERC instead of the whole deduction total.
    ''' </summary>
    Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            If (UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA") Or (UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE") Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The cash counterpart of CHEQ: it applies only when the payment type is EFECTIVO, and TOTA is
    ''' otherwise left as it was.
    ''' </summary>
    Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            If (UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO") Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the Exento amount of every concept in the collection, regardless of type or Totaliza
    ''' flag. The sum builds in a local variable, so EXEN is replaced rather than accumulated.
    ''' </summary>
    Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim fConcepto As CLS_CONCEPTO
        Dim exento As Double
        Try

            exento = 0
            For Each fConcepto In mCONCEPTOS
                exento += fConcepto.Exento
            Next
            mCONCEPTOS.Item("EXEN").Total = exento

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sorts taxable amounts into three buckets by the Reglamento code. A concept with any other
    ''' code adds to none of them, and all three totals are overwritten on each run.
    ''' </summary>
    Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim fConcepto As CLS_CONCEPTO
        Dim Pgr1 As Double
        Dim Pgr2 As Double
        Dim Pgr3 As Double
        Try

            Pgr1 = 0
            Pgr2 = 0
            Pgr3 = 0
            For Each fConcepto In mCONCEPTOS
                Select Case fConcepto.Reglamento
                    Case 80 ' "P"      ' 80 ASCII
                        Pgr1 += fConcepto.Gravado
                    Case 86 ' "V"      ' 86 ASCII
                        Pgr2 += fConcepto.Gravado
                    Case 79 ' "O"      ' 79 ASCII
                        Pgr3 += fConcepto.Gravado
                End Select
            Next
            mCONCEPTOS.Item("PGR1").Total = Pgr1
            mCONCEPTOS.Item("PGR2").Total = Pgr2
            mCONCEPTOS.Item("PGR3").Total = Pgr3

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds three bases in one pass over the concepts: the payroll-tax amount (2%SN), its taxable
    ''' base (B2%N) and the IETU base (BIETU).
    ''' </summary>
    Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim fConcepto As CLS_CONCEPTO
        Dim strConcepto As String
        Try

            ' All three are cleared first because the loop only adds to them.
            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0

            For Each fConcepto In mCONCEPTOS
                strConcepto = fConcepto.Clave.Trim & ","
                ' Here And works bitwise on mixed operands, and True converts to -1. A nonzero
                ' InStr position therefore survives when all three flags hold, and any False
                ' yields 0. The payroll-tax amount multiplies by the global factor as it stands,
                ' with no division by 100. If the factor is 0.02, a total of 1000 adds 20.
                If (InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & strConcepto)) And (fConcepto.TipoConcepto.Trim = "P") And (fConcepto.Total <> 0) And (fConcepto.Totaliza) Then
                    mCONCEPTOS.Item("2%SN").Total += fConcepto.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS.Item("B2%N").Total += fConcepto.Total
                End If
                ' The IETU base takes every concept whose key is a whole entry of the list, spaces
                ' ignored, whatever its type, total or Totaliza flag.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & fConcepto.Clave.Trim & ",") Then
                    mCONCEPTOS.Item("BIETU").Total += fConcepto.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For a worker who is not calculated, the day counts are filled straight from the worker. The
    ''' net-pay field that matches the payment type is set to 0.
    ''' </summary>
    Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                .Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
                .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                ' Any payment type other than card or cheque, including an empty one, zeroes TOTA
                ' instead of CHEQ.
                If (UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA") Or (UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE") Then
                    .Item("CHEQ").Total = 0
                Else
                    .Item("TOTA").Total = 0
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

End Class
