' Computes day counts and employer provisions for one worker and one period. It reads and writes
' the Total of concepts kept in a shared collection keyed by code. Later methods read totals that
' earlier ones wrote, so the day methods (DVIG, DICG, DVAC, DPEND, DINCAP, DIASM, DIAST) have to
' run before the provisions, and the perceptions sum has to run last. None of the functions sets a
' return value; the collection is the only output. Each method catches its own exceptions and
' shows them in a message box, so totals not yet assigned keep their earlier values.
Imports MinetraLogic
Imports Procnasa.Cls
Imports System.Data.SqlClient
Partial Public Class CLS_GARDAZO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Handles the DDESC concept. Exento and Gravado are cleared in both branches.
    ''' </summary>
    Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim rCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("DDESC")

            ' A captured concept takes the first nonzero of Cap1, Cap2 and Cap3, in that order.
            ' For example, Cap1 0, Cap2 2 and Cap3 5 gives 2, and all zero gives 0. The methods
            ' below that check Capturado use this same precedence.
            If rCONCEPTO.Capturado Then
                If rCONCEPTO.Cap1 <> 0.0# Then
                    rCONCEPTO.Total = rCONCEPTO.Cap1
                ElseIf rCONCEPTO.Cap2 <> 0.0# Then
                    rCONCEPTO.Total = rCONCEPTO.Cap2
                ElseIf rCONCEPTO.Cap3 <> 0.0# Then
                    rCONCEPTO.Total = rCONCEPTO.Cap3
                Else
                    rCONCEPTO.Total = 0.0#
                End If
            Else
                ' When nothing is captured, the total is the rest-day figure held on the worker
                ' object.
                rCONCEPTO.Total = mTRABAJADOR.DiasDescanso
            End If

            rCONCEPTO.Exento = 0.0#
            rCONCEPTO.Gravado = 0.0#

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDescanso : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills DINCAP with a negative day count taken from the incapacity table, unless a value is
    ''' captured.
    ''' </summary>
    Function c_DINC_DiasIncapacidadGeneral(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim rCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("DINCAP")

            If rCONCEPTO.Capturado Then
                If rCONCEPTO.Cap1 <> 0.0# Then
                    rCONCEPTO.Total = rCONCEPTO.Cap1
                ElseIf rCONCEPTO.Cap2 <> 0.0# Then
                    rCONCEPTO.Total = rCONCEPTO.Cap2
                ElseIf rCONCEPTO.Cap3 <> 0.0# Then
                    rCONCEPTO.Total = rCONCEPTO.Cap3
                Else
                    rCONCEPTO.Total = 0.0#
                End If
            Else
                Dim infonavit() As DataRow
                Dim ls_dias As Integer
                ' Each matching incapacity row counts as one day, so the count is the number of
                ' rows for this worker with classification E. The worker key is spliced into the
                ' filter text.
                infonavit = gdtINCAPACIDADES.Select("CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave & "' and clasificacion='E'")
                If infonavit IsNot Nothing Then
                    ls_dias = infonavit.Length
                End If

                ' Under PagoConfianza the count is capped at the DVIG total and then floored at
                ' zero. For example, 5 rows with DVIG 3 gives 3. VB's And evaluates both sides, so
                ' DVIG is looked up even when the flag is off.
                If gPARAMS02.PagoConfianza And ls_dias > mCONCEPTOS.Item("DVIG").Total Then
                    ls_dias = mCONCEPTOS.Item("DVIG").Total
                    ls_dias = IIf(ls_dias < 0, 0, ls_dias)
                End If
                ' The value is stored negative, so 3 days becomes -3. The full-period check in
                ' c_DIRT_DiasIncapacidadRiesgo takes absolute values before comparing against
                ' DVIG.
                rCONCEPTO.Total = ls_dias * -1
            End If

            rCONCEPTO.Exento = 0.0#
            rCONCEPTO.Gravado = 0.0#

        Catch ex As Exception
            MessageBox.Show("c_DINC_DiasIncapacidadGeneral : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills DIASM the same way as DINCAP, but counts classification M rows.
    ''' </summary>
    Function c_DIMA_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim rCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("DIASM")

            If rCONCEPTO.Capturado Then
                If rCONCEPTO.Cap1 <> 0.0# Then
                    rCONCEPTO.Total = rCONCEPTO.Cap1
                ElseIf rCONCEPTO.Cap2 <> 0.0# Then
                    rCONCEPTO.Total = rCONCEPTO.Cap2
                ElseIf rCONCEPTO.Cap3 <> 0.0# Then
                    rCONCEPTO.Total = rCONCEPTO.Cap3
                Else
                    rCONCEPTO.Total = 0.0#
                End If
            Else
                Dim infonavit() As DataRow
                Dim ls_dias As Integer
                infonavit = gdtINCAPACIDADES.Select("CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave & "' and clasificacion='M'")
                If infonavit IsNot Nothing Then
                    ls_dias = infonavit.Length
                End If

                If gPARAMS02.PagoConfianza And ls_dias > mCONCEPTOS.Item("DVIG").Total Then
                    ls_dias = mCONCEPTOS.Item("DVIG").Total
                    ls_dias = IIf(ls_dias < 0, 0, ls_dias)
                End If

                rCONCEPTO.Total = ls_dias * -1
            End If

            rCONCEPTO.Exento = 0.0#
            rCONCEPTO.Gravado = 0.0#

        Catch ex As Exception
            MessageBox.Show("c_DIMA_DiasIncapacidadMaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills DIAST from classification T rows, then checks whether the three incapacity concepts
    ''' together cover the period.
    ''' </summary>
    Function c_DIRT_DiasIncapacidadRiesgo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim rCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("DIAST")

            If rCONCEPTO.Capturado Then
                If rCONCEPTO.Cap1 <> 0.0# Then
                    rCONCEPTO.Total = rCONCEPTO.Cap1
                ElseIf rCONCEPTO.Cap2 <> 0.0# Then
                    rCONCEPTO.Total = rCONCEPTO.Cap2
                ElseIf rCONCEPTO.Cap3 <> 0.0# Then
                    rCONCEPTO.Total = rCONCEPTO.Cap3
                Else
                    rCONCEPTO.Total = 0.0#
                End If
            Else
                Dim infonavit() As DataRow
                Dim ls_dias As Integer
                infonavit = gdtINCAPACIDADES.Select("CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave & "' and clasificacion='T'")
                If infonavit IsNot Nothing Then
                    ls_dias = infonavit.Length
                End If

                If gPARAMS02.PagoConfianza And ls_dias > mCONCEPTOS.Item("DVIG").Total Then
                    ls_dias = mCONCEPTOS.Item("DVIG").Total
                    ls_dias = IIf(ls_dias < 0, 0, ls_dias)
                End If
                rCONCEPTO.Total = ls_dias * -1
            End If

            ' The check compares the sum of the absolute incapacity totals with DVIG. For example,
            ' DVIG 7 with DINCAP -4, DIASM 0 and DIAST -3 gives 4 + 0 + 3 = 7 ≥ 7, so DAUS, DIPE
            ' and DICG are cleared. Math.Abs lets captured positive values and computed negative
            ' ones count alike. DINCAP and DIASM are read as they stand, so their methods must
            ' already have run for this worker. A DVIG of zero or less skips the reset.
            If CInt(Math.Abs(mCONCEPTOS.Item("DIAST").Total) + Math.Abs(mCONCEPTOS.Item("DINCAP").Total) + Math.Abs(mCONCEPTOS.Item("DIASM").Total)) >= mCONCEPTOS.Item("DVIG").Total And mCONCEPTOS.Item("DVIG").Total > 0.0# Then
                'Si Incapacidad cubre el periodo completo no debe calcular prima dominical ni dias pendientes ni incapacidad general 
                mCONCEPTOS.Item("DAUS").Total = 0.0#
                mCONCEPTOS.Item("DIPE").Total = 0.0#
                mCONCEPTOS.Item("DICG").Total = 0.0#
            End If

            rCONCEPTO.Exento = 0.0#
            rCONCEPTO.Gravado = 0.0#

        Catch ex As Exception
            MessageBox.Show("c_DIRT_DiasIncapacidadRiesgo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds the IMSS provision from the most recent rate row and the worker's integrated salary.
    ''' Unlike the captured concepts, it has no manual override. It also writes PROIV and PROCV.
    ''' </summary>
    Function c_PIMSP_ProvisionImss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lf_uma, lf_tres_uma As Double
            ' The base daily amount is the UMA when PIMSP's AplicaUma is exactly "SI", and the DF
            ' minimum wage otherwise. IIf evaluates both arguments in either case. The thresholds
            ' below are 3× and 25× this base.
            lf_uma = IIf(rCONCEPTOS("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim lf_25_uma = lf_uma * 25
            lf_tres_uma = lf_uma * 3
            Dim rsPORCIMSS() As DataRow
            Dim drPORCIMSS As DataRow
            Dim lf_cfp, lf_cpp, lf_pdp, lf_crpp, lf_r, lf_ivp, lf_guard, lf_ivst, lf_retiro, lf_cvp, lf_apinf As Double
            ' Rows dated up to now are sorted newest first, so row 0 is the latest rate set in
            ' effect. If no such row exists, every rate stays 0 and every component below comes
            ' out 0.
            rsPORCIMSS = dbPORCIMSS.Select("FECHA<='" & Now() & "'", "FECHA DESC")
            If rsPORCIMSS.Length > 0 Then
                drPORCIMSS = rsPORCIMSS(0)
                lf_cfp = drPORCIMSS("cfp")
                lf_cpp = drPORCIMSS("cpp")
                lf_pdp = drPORCIMSS("pdp")
                lf_crpp = drPORCIMSS("crpp")
                lf_ivp = drPORCIMSS("ivp")
                lf_guard = drPORCIMSS("guard")
                lf_ivst = drPORCIMSS("ivst")
                ' These three columns fall back to 0 when null. The other columns are read
                ' directly, so a null there throws and no PIMSP total is written.
                lf_retiro = IIf(Not IsDBNull(drPORCIMSS("retiro")), drPORCIMSS("retiro"), 0)
                lf_cvp = IIf(Not IsDBNull(drPORCIMSS("cvp")), drPORCIMSS("cvp"), 0)
                lf_apinf = IIf(Not IsDBNull(drPORCIMSS("APINF")), drPORCIMSS("APINF"), 0)
            End If
            Dim li_dias_periodo, li_vacaciones, li_pendientes, li_incapacidades, li_maternidad, li_riesgos, li_pagados, li_ausencias, li_pagados_tunel As Integer

            ' The day base used throughout is DVIG + DICG + DVAC + DPEND. Each Double total is
            ' rounded to Integer on assignment, with ties going to even, so 6.5 becomes 6.
            li_dias_periodo = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DICG").Total
            li_vacaciones = mCONCEPTOS.Item("DVAC").Total
            li_pendientes = mCONCEPTOS.Item("DPEND").Total
            li_incapacidades = mCONCEPTOS.Item("DINCAP").Total
            li_maternidad = mCONCEPTOS.Item("DIASM").Total
            li_riesgos = mCONCEPTOS.Item("DIAST").Total
            li_ausencias = mCONCEPTOS.Item("DAUS").Total
            li_pagados = rCONCEPTOS.Item("DAUS").Total
            li_pagados_tunel = rCONCEPTOS.Item("DINCAP").Total

            Dim rsREGPATRONALES() As DataRow
            Dim drREGPATRONALES As DataRow

            ' The risk rate comes from the worker's first employer-registration row, or 0 if no
            ' row matches.
            rsREGPATRONALES = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If rsREGPATRONALES.Length > 0 Then
                drREGPATRONALES = rsREGPATRONALES(0)
                lf_r = drREGPATRONALES("RIESGO_TRABAJO")
            Else
                lf_r = 0.0#
            End If
            'enfermedad
            Dim lf_ImssE, lf_ImssSE, lf_Invalidez_GY, lf_Guarderias, lf_retiro_imss, lf_Acumulable, lf_cesantia_infonavit As Double
            ' This fee is charged on the base amount regardless of salary. For example, base 100,
            ' 15 days and cfp 20.4 gives 100 × 15 × 0.204 = 306.
            lf_ImssE = lf_uma * (li_dias_periodo + li_vacaciones + li_pendientes) * (lf_cfp / 100)
            ' This fee applies only to the part of the integrated salary above 3× base. For
            ' example, SDI 500 with base 100 gives (500 − 300) × days × cpp/100; an SDI at or
            ' below 300 gives 0.
            If mTRABAJADOR.SueldoIntegrado > lf_tres_uma Then
                lf_ImssSE = (mTRABAJADOR.SueldoIntegrado - lf_tres_uma) * (li_dias_periodo + li_vacaciones + li_pendientes) * (lf_cpp / 100)
            Else
                lf_ImssSE = 0.0#
            End If

            ' These three components charge the full integrated salary times days at their own
            ' percentage. The one stored in lf_retiro_imss uses the risk rate from the
            ' registration row.
            lf_Invalidez_GY = mTRABAJADOR.SueldoIntegrado * (li_dias_periodo + li_vacaciones + li_pendientes) * (lf_pdp / 100)
            lf_cesantia_infonavit = mTRABAJADOR.SueldoIntegrado * (li_dias_periodo + li_vacaciones + li_pendientes) * (lf_crpp / 100)
            lf_retiro_imss = mTRABAJADOR.SueldoIntegrado * (li_dias_periodo + li_vacaciones + li_pendientes) * (lf_r / 100)
            'Tope de 25 uma Invert 2022
            If mTRABAJADOR.SueldoIntegrado >= lf_25_uma Then
                lf_Acumulable = lf_uma * lf_ivst * (li_dias_periodo + li_vacaciones + li_pendientes) * (lf_ivp / 100)
            Else
                lf_Acumulable = mTRABAJADOR.SueldoIntegrado * (li_dias_periodo + li_vacaciones + li_pendientes) * (lf_ivp / 100)
            End If
            lf_Guarderias = mTRABAJADOR.SueldoIntegrado * (li_dias_periodo + li_vacaciones + li_pendientes) * (lf_guard / 100)

            Dim lf_retiro_infonavit2 As Double

            ' Applies the same 25× base cap as above, this time with the cvp rate.
            If mTRABAJADOR.SueldoIntegrado >= lf_25_uma Then
                lf_retiro_infonavit2 = lf_uma * lf_ivst * (li_dias_periodo + li_vacaciones + li_pendientes) * (lf_cvp / 100)
            Else
                lf_retiro_infonavit2 = mTRABAJADOR.SueldoIntegrado * (li_dias_periodo + li_vacaciones + li_pendientes) * (lf_cvp / 100)
            End If

            ' PROIV and PROCV also hold their parts separately. PIMSP is the sum of all eight
            ' components, including those two.
            rCONCEPTOS.Item("PROIV").Total = lf_Acumulable
            rCONCEPTOS.Item("PROCV").Total = lf_retiro_infonavit2
            rCONCEPTOS.Item("PIMSP").Total = lf_ImssE + lf_ImssSE + lf_Invalidez_GY + lf_cesantia_infonavit + lf_retiro_imss + lf_Acumulable + lf_Guarderias + lf_retiro_infonavit2
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_ProvisionImss : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computed value is 5% of the integrated salary times the day base. For example, SDI 400 over
    ''' 15 days gives 400 × 15 × 0.05 = 300.
    ''' </summary>
    Function c_PINFP_ProvisionInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim rCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("PINFP")
            ' The day values are read before the captured check but are used only in the computed
            ' branch.
            Dim li_dias_periodo, li_vacaciones, li_pendientes, li_incapacidades, li_maternidad, li_riesgos, li_pagados, li_ausencias As Integer

            li_dias_periodo = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DICG").Total
            li_vacaciones = mCONCEPTOS.Item("DVAC").Total
            li_pendientes = mCONCEPTOS.Item("DPEND").Total
            li_incapacidades = mCONCEPTOS.Item("DINCAP").Total
            li_maternidad = mCONCEPTOS.Item("DIASM").Total
            li_riesgos = mCONCEPTOS.Item("DIAST").Total
            li_ausencias = mCONCEPTOS.Item("DAUS").Total

            If rCONCEPTO.Capturado Then
                If rCONCEPTO.Cap1 <> 0.0# Then
                    rCONCEPTO.Total = rCONCEPTO.Cap1
                ElseIf rCONCEPTO.Cap2 <> 0.0# Then
                    rCONCEPTO.Total = rCONCEPTO.Cap2
                ElseIf rCONCEPTO.Cap3 <> 0.0# Then
                    rCONCEPTO.Total = rCONCEPTO.Cap3
                Else
                    rCONCEPTO.Total = 0.0#
                End If
            Else
                rCONCEPTO.Total = mTRABAJADOR.SueldoIntegrado * (li_dias_periodo + li_vacaciones + li_pendientes) * 0.05
            End If
        Catch ex As Exception
            MessageBox.Show("c_PINFP_ProvisionInfonavit : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prorates the annual aguinaldo days over the period's day base. The days come from the
    ''' integration-type row matching the worker type and seniority. It uses SueldoDiario, not the
    ''' integrated salary.
    ''' </summary>
    Function c_PROAG_ProvisionAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim rCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("PROAG")
            Dim li_dias_periodo, li_vacaciones, li_pendientes, li_incapacidades, li_maternidad, li_riesgos, li_pagados, li_ausencias As Integer
            Dim lf_aguinaldo As Double
            li_dias_periodo = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DICG").Total
            li_vacaciones = mCONCEPTOS.Item("DVAC").Total
            li_pendientes = mCONCEPTOS.Item("DPEND").Total
            li_incapacidades = mCONCEPTOS.Item("DINCAP").Total
            li_maternidad = mCONCEPTOS.Item("DIASM").Total
            li_riesgos = mCONCEPTOS.Item("DIAST").Total
            li_ausencias = mCONCEPTOS.Item("DAUS").Total

            If rCONCEPTO.Capturado Then
                If rCONCEPTO.Cap1 <> 0.0# Then
                    rCONCEPTO.Total = rCONCEPTO.Cap1
                ElseIf rCONCEPTO.Cap2 <> 0.0# Then
                    rCONCEPTO.Total = rCONCEPTO.Cap2
                ElseIf rCONCEPTO.Cap3 <> 0.0# Then
                    rCONCEPTO.Total = rCONCEPTO.Cap3
                Else
                    rCONCEPTO.Total = 0.0#
                End If
            Else
                Dim rs() As DataRow
                Dim dr As DataRow
                ' Seniority counts full anniversaries reached by the period end, plus one. A worker
                ' hired in December with a period ending the next January gets seniority 1.
                Dim li_antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                ' The worker type is trimmed to match CLAVE_FACTOR, and the seniority is spliced
                ' in as a quoted literal. If no row matches, lf_aguinaldo stays 0 and the total is
                ' set to 0.
                rs = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & li_antiguedad & "'")
                If rs.Length > 0 Then
                    dr = rs(0)
                    ' Here / is floating-point division. For example, 15 aguinaldo days over 15
                    ' period days at salary 300 gives 15/365 × 15 × 300 ≈ 184.93.
                    lf_aguinaldo = (CInt(dr("dias_aguinaldo")) / 365) * (li_dias_periodo + li_vacaciones + li_pendientes) * mTRABAJADOR.SueldoDiario

                End If
                rCONCEPTO.Total = lf_aguinaldo
            End If
        Catch ex As Exception
            MessageBox.Show("c_PROAG_ProvisionAguinaldo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the same figure as c_PROAG_ProvisionAguinaldo, but stores it under AGUI.
    ''' </summary>
    Function c_AGUI_ProvisionAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim rCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("AGUI")
            Dim li_dias_periodo, li_vacaciones, li_pendientes, li_incapacidades, li_maternidad, li_riesgos, li_pagados, li_ausencias As Integer
            Dim lf_aguinaldo As Double
            li_dias_periodo = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DICG").Total
            li_vacaciones = mCONCEPTOS.Item("DVAC").Total
            li_pendientes = mCONCEPTOS.Item("DPEND").Total
            li_incapacidades = mCONCEPTOS.Item("DINCAP").Total
            li_maternidad = mCONCEPTOS.Item("DIASM").Total
            li_riesgos = mCONCEPTOS.Item("DIAST").Total
            li_ausencias = mCONCEPTOS.Item("DAUS").Total

            If rCONCEPTO.Capturado Then
                If rCONCEPTO.Cap1 <> 0.0# Then
                    rCONCEPTO.Total = rCONCEPTO.Cap1
                ElseIf rCONCEPTO.Cap2 <> 0.0# Then
                    rCONCEPTO.Total = rCONCEPTO.Cap2
                ElseIf rCONCEPTO.Cap3 <> 0.0# Then
                    rCONCEPTO.Total = rCONCEPTO.Cap3
                Else
                    rCONCEPTO.Total = 0.0#
                End If
            Else
                Dim rs() As DataRow
                Dim dr As DataRow
                Dim li_antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                rs = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & li_antiguedad & "'")
                If rs.Length > 0 Then
                    dr = rs(0)
                    lf_aguinaldo = (CInt(dr("dias_aguinaldo")) / 365) * (li_dias_periodo + li_vacaciones + li_pendientes) * mTRABAJADOR.SueldoDiario

                End If
                rCONCEPTO.Total = lf_aguinaldo
            End If
        Catch ex As Exception
            MessageBox.Show("c_AGUI_ProvisionAguinaldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same lookup as the aguinaldo provision but prorates dias_vacaciones. For example,
    ''' 12 vacation days, 15 period days and salary 300 gives 12/365 × 15 × 300 ≈ 147.95.
    ''' </summary>
    Function c_PVAC_ProvisionVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim rCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("PVAC")
            Dim li_dias_periodo, li_vacaciones, li_pendientes, li_incapacidades, li_maternidad, li_riesgos, li_pagados, li_ausencias As Integer
            Dim lf_aguinaldo As Double

            li_dias_periodo = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DICG").Total
            li_vacaciones = mCONCEPTOS.Item("DVAC").Total
            li_pendientes = mCONCEPTOS.Item("DPEND").Total
            li_incapacidades = mCONCEPTOS.Item("DINCAP").Total
            li_maternidad = mCONCEPTOS.Item("DIASM").Total
            li_riesgos = mCONCEPTOS.Item("DIAST").Total
            li_ausencias = mCONCEPTOS.Item("DAUS").Total

            If rCONCEPTO.Capturado Then
                If rCONCEPTO.Cap1 <> 0.0# Then
                    rCONCEPTO.Total = rCONCEPTO.Cap1
                ElseIf rCONCEPTO.Cap2 <> 0.0# Then
                    rCONCEPTO.Total = rCONCEPTO.Cap2
                ElseIf rCONCEPTO.Cap3 <> 0.0# Then
                    rCONCEPTO.Total = rCONCEPTO.Cap3
                Else
                    rCONCEPTO.Total = 0.0#
                End If
            Else

                Dim rs() As DataRow
                Dim dr As DataRow
                Dim li_antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                rs = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & li_antiguedad & "'")

                If rs.Length > 0 Then
                    dr = rs(0)
                    ' If no integration row matches, the total is set to 0.
                    lf_aguinaldo = (CInt(dr("dias_vacaciones")) / 365) * (li_dias_periodo + li_vacaciones + li_pendientes) * mTRABAJADOR.SueldoDiario
                End If

                rCONCEPTO.Total = lf_aguinaldo
            End If
        Catch ex As Exception
            MessageBox.Show("c_PVAC_ProvisionVacaciones : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes the vacation provision and multiplies it by porcentaje_prima/100. With the numbers
    ''' above and a percentage of 25, that gives 147.95 × 0.25 ≈ 36.99.
    ''' </summary>
    Function c_PROPV_ProvisionPrimaVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim rCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("PROPV")
            Dim li_dias_periodo, li_vacaciones, li_pendientes, li_incapacidades, li_maternidad, li_riesgos, li_pagados, li_ausencias As Integer
            Dim lf_aguinaldo As Double

            li_dias_periodo = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DICG").Total
            li_vacaciones = mCONCEPTOS.Item("DVAC").Total
            li_pendientes = mCONCEPTOS.Item("DPEND").Total
            li_incapacidades = mCONCEPTOS.Item("DINCAP").Total
            li_maternidad = mCONCEPTOS.Item("DIASM").Total
            li_riesgos = mCONCEPTOS.Item("DIAST").Total
            li_ausencias = mCONCEPTOS.Item("DAUS").Total

            If rCONCEPTO.Capturado Then
                If rCONCEPTO.Cap1 <> 0.0# Then
                    rCONCEPTO.Total = rCONCEPTO.Cap1
                ElseIf rCONCEPTO.Cap2 <> 0.0# Then
                    rCONCEPTO.Total = rCONCEPTO.Cap2
                ElseIf rCONCEPTO.Cap3 <> 0.0# Then
                    rCONCEPTO.Total = rCONCEPTO.Cap3
                Else
                    rCONCEPTO.Total = 0.0#
                End If
            Else

                Dim rs() As DataRow
                Dim dr As DataRow
                Dim li_antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                rs = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & li_antiguedad & "'")

                If rs.Length > 0 Then
                    dr = rs(0)
                    ' Both columns are converted implicitly, dias to Integer and prima to Double.
                    ' A null in either throws before the total is assigned.
                    Dim dias As Integer = dr("dias_vacaciones")
                    Dim prima As Double = dr("porcentaje_prima")
                    lf_aguinaldo = (dias / 365) * (li_dias_periodo + li_vacaciones + li_pendientes) * mTRABAJADOR.SueldoDiario * (prima / 100)
                End If

                rCONCEPTO.Total = lf_aguinaldo
            End If

        Catch ex As Exception
            MessageBox.Show("c_PROPV_ProvisionPrimaVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computed value is 2% of the integrated salary times the day base. For example, SDI 400 over
    ''' 15 days gives 400 × 15 × 0.02 = 120.
    ''' </summary>
    Function c_SAR_ProvisionSAR(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim rCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("SAR")
            Dim li_dias_periodo, li_vacaciones, li_pendientes, li_incapacidades, li_maternidad, li_riesgos, li_pagados, li_ausencias As Integer

            li_dias_periodo = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DICG").Total
            li_vacaciones = mCONCEPTOS.Item("DVAC").Total
            li_pendientes = mCONCEPTOS.Item("DPEND").Total
            li_incapacidades = mCONCEPTOS.Item("DINCAP").Total
            li_maternidad = mCONCEPTOS.Item("DIASM").Total
            li_riesgos = mCONCEPTOS.Item("DIAST").Total
            li_ausencias = mCONCEPTOS.Item("DAUS").Total

            If rCONCEPTO.Capturado Then
                If rCONCEPTO.Cap1 <> 0.0# Then
                    rCONCEPTO.Total = rCONCEPTO.Cap1
                ElseIf rCONCEPTO.Cap2 <> 0.0# Then
                    rCONCEPTO.Total = rCONCEPTO.Cap2
                ElseIf rCONCEPTO.Cap3 <> 0.0# Then
                    rCONCEPTO.Total = rCONCEPTO.Cap3
                Else
                    rCONCEPTO.Total = 0.0#
                End If
            Else
                rCONCEPTO.Total = mTRABAJADOR.SueldoIntegrado * (li_dias_periodo + li_vacaciones + li_pendientes) * 0.02
            End If

        Catch ex As Exception
            MessageBox.Show("c_SAR_ProvisionSAR : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sums perception totals into PERC and NOGR, so it must run after every perception concept has
    ''' been computed. The worker and period arguments are not read.
    ''' </summary>
    Function c_PERC_PERCEPCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim rCONCEPTO As CLS_CONCEPTO
            ' Both sums are reset first, so running the method again does not add onto the
            ' previous result.
            mCONCEPTOS.Item("PERC").Total = 0.0#
            mCONCEPTOS.Item("NOGR").Total = 0.0#

            ' Walks every concept in the collection.
            For Each rCONCEPTO In mCONCEPTOS
                ' PERC takes type P concepts flagged Totaliza, and NOGR takes type P concepts
                ' whose class is AJUSTE. A concept meeting both conditions is added to both sums.
                ' Trimming lets padded codes match.
                If rCONCEPTO.TipoConcepto.Trim = "P" And rCONCEPTO.Totaliza Then
                    mCONCEPTOS.Item("PERC").Total += rCONCEPTO.Total
                End If
                If rCONCEPTO.TipoConcepto.Trim = "P" And rCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS.Item("NOGR").Total += rCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function


End Class
