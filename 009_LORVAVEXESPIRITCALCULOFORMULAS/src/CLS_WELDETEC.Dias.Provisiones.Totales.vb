' Computes one worker's payroll concepts for a period: day counts, employer provisions and the pay
' totals. Each method writes the Total of one or more entries in the concept collection it is
' given, and later methods read Totals that earlier ones set, so call order matters. DVIG comes
' before DAUS and DINCAP, which can both reduce it. DAUS and DINCAP come before PIMSP, PINFP and
' SAR; DVIG, DVAC and DPEND before the bonus and vacation provisions; PERC and DEDU before CHEQ
' and CHEQ1. Day counts and rates come from global DataTables filtered in memory, and every method
' catches its own exceptions in a message box, leaving Totals as they stood when the error
' happened.
Partial Public Class CLS_WELDETEC
    Implements I_FORMULARIO

    ''' <summary>
    ''' Counts the worker's type 'O' absence rows in a date window and stores the count in both Cap1
    ''' and Total of DIASO. When DIASO is captured, its Cap1 is used as is and nothing is counted.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS)

        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim iDIAS As Integer = 0

            If oCONCEPTOS.Item("DIASO").Capturado Then
                oCONCEPTOS.Item("DIASO").Total = oCONCEPTOS.Item("DIASO").Cap1
            Else
                Dim sSqlFaltahrs As String
                Dim dFECHA_CORTE_INICIAL As Date
                Dim dFECHA_CORTE_FINAL As Date

                ' Type 'A' takes the period's cut dates as the window; any other value takes the
                ' period's start and end dates.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    dFECHA_CORTE_INICIAL = oPERIODO.FechaCorteInicial
                    dFECHA_CORTE_FINAL = oPERIODO.FechaCorteFinal
                Else
                    dFECHA_CORTE_INICIAL = oPERIODO.FechaInicial
                    dFECHA_CORTE_FINAL = oPERIODO.FechaFinal
                End If

                ' A last movement inside the window moves its start forward: with a window from
                ' the 1st to the 15th and a movement on the 10th, only days 10 to 15 are counted.
                ' A movement outside the window leaves it unchanged.
                If oTRABAJADOR.FechaUltimoMov >= dFECHA_CORTE_INICIAL And oTRABAJADOR.FechaUltimoMov <= dFECHA_CORTE_FINAL Then
                    dFECHA_CORTE_INICIAL = oTRABAJADOR.FechaUltimoMov
                End If

                sSqlFaltahrs = "(cve146='" & oTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(dFECHA_CORTE_INICIAL, "dd/MM/yyyy") & _
                               "' and fha194<='" & Format(dFECHA_CORTE_FINAL, "dd/MM/yyyy") & "') and (tipo ='O')"
                ' Each matching row in gdtFALTAS counts as one day, so the result is a row count,
                ' not a sum of any column.
                iDIAS = gdtFALTAS.Select(sSqlFaltahrs).Length

                ' Writing the count back into Cap1 keeps Cap1 and Total equal for this concept.
                oCONCEPTOS.Item("DIASO").Cap1 = iDIAS
                oCONCEPTOS.Item("DIASO").Total = iDIAS
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets DVIG to the captured Cap1 or else to the worker's DiasTrabajados. DAUS and DINCAP later
    ''' subtract from this Total, so running this after them discards their adjustments.
    ''' </summary>
    Public Overridable Function c_DVIG_DiasTrabajadosContingencia(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS)

        Try
            Dim oCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("DVIG")
            Dim dblValor As Double = 0
            If oCONCEPTO.Capturado Then
                oCONCEPTO.Total = oCONCEPTO.Cap1
            Else
                dblValor = mTRABAJADOR.DiasTrabajados
                oCONCEPTO.Total = dblValor
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DiasTrabajadosContingencia : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Builds DAUS from two helper day counts plus the count of type 'O' absence rows between the
    ''' period's cut dates, and moves part of the first helper count out of DVIG.
    ''' </summary>
    Public Overridable Function c_DAUS_DIAS_AUSENTISMO_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS)

        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            ' Both helper counts use the period's cut dates whatever the value of
            ' TipoCorteAusentismo.
            Dim DVIG_Ajustado As Double = MOD_FUNCIONES.fnGetFaltasPremioPuntualidadAsistencia_WELDETEC2(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal)
            Dim DAUS_Ajustado As Double = MOD_FUNCIONES.fnGetFaltasPremioPuntualidadAsistencia_WELDETEC21(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal)
            Dim sSqlFaltahrs As String = "(cve146='" & oTRABAJADOR.Clave & "') and (fha194>='" & Format(oPERIODO.FechaCorteInicial, "dd/MM/yyyy") & _
                                                "' and fha194<='" & Format(oPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='O')"
            Dim iDIAS As Integer = gdtFALTAS.Select(sSqlFaltahrs).Length

            ' With DVIG_Ajustado = 2 the adjustment is 2 × 0.1666 = 0.3332, so DVIG drops by
            ' 0.3332. With DAUS_Ajustado = 1 and 3 'O' rows, DAUS becomes 1 + 2 + 0.3332 + 3 =
            ' 6.3332. Values below 1 skip the adjustment.
            If DVIG_Ajustado >= 1 Then
                Dim DAJUSTE_DVIG As Double = DVIG_Ajustado * 0.1666
                ' This subtracts from the current DVIG Total, so calling the method twice
                ' subtracts twice.
                oCONCEPTOS.Item("DVIG").Total -= DAJUSTE_DVIG
                oCONCEPTOS.Item("DAUS").Total = DAUS_Ajustado + DVIG_Ajustado + DAJUSTE_DVIG + iDIAS
            Else
                oCONCEPTOS.Item("DAUS").Total = DAUS_Ajustado + DVIG_Ajustado + iDIAS
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Copies the worker's rest days into DDESC; there is no captured override here.
    ''' </summary>
    Public Function c_DDESC_DIAS_DESCANSO_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS)

        Try
            mCONCEPTOS.Item("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A nonzero Cap1 or a captured flag makes Cap1 the incapacity days and also removes them from
    ''' DVIG. Otherwise the worker's DiasIncapacidad is used and DVIG is left alone.
    ''' </summary>
    Public Function c_DINC_DIAS_INCAPACIDAD_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oconceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If (oconceptos.Item("DINCAP").Cap1 <> 0 Or oconceptos.Item("DINCAP").Capturado = True) Then
                oconceptos.Item("DINCAP").Total = oconceptos.Item("DINCAP").Cap1
                oconceptos.Item("DVIG").Total -= oconceptos.Item("DINCAP").Cap1
            Else
                oconceptos.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINC_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes eight employer contribution components from the newest rate row, the worker's
    ''' integrated salary and the period's days. It stores two of them in PROIV and PROCV and their
    ''' sum in PIMSP.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS)

        Try
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim dblSalary As Double
            ' Picks the reference daily amount used by PCFP and by the threshold bases. It is the
            ' UMA value when the concept's AplicaUma is SI, otherwise the minimum salary
            ' parameter.
            dblSalary = IIf(oConceptos.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim VUMA As Double = dblSalary * 25 ' Área A
            Dim V3UMA As Double = dblSalary * 3 ' Área B

            Dim iCFP As Double
            Dim iCPP As Double
            Dim iPDP As Double
            Dim iCRPP As Double
            Dim iIVP As Double
            Dim iGUAR As Double
            Dim iIVST As Double
            Dim iRETIRO As Double
            Dim iCVP As Double
            Dim IAPINF As Double

            ' Takes the newest rate row dated on or before the period's end. With no row, every
            ' rate stays 0 and the provision is 0.
            Dim Filas() As System.Data.DataRow = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
            If Filas.Length > 0 Then
                Dim Fila As System.Data.DataRow
                Fila = Filas(0)
                iCFP = Fila.Item("cfp")
                iCPP = Fila.Item("cpp")
                iPDP = Fila.Item("pdp")
                iCRPP = Fila.Item("crpp")
                iIVP = Fila.Item("ivp")
                iGUAR = Fila.Item("guard")
                iIVST = Fila.Item("ivst")
                ' Only these three rate columns map DBNull to 0; the others are read directly.
                iRETIRO = IIf(IsDBNull(Fila.Item("retiro")), 0, Fila.Item("retiro"))
                iCVP = IIf(IsDBNull(Fila.Item("cvp")), 0, Fila.Item("cvp"))
                IAPINF = IIf(IsDBNull(Fila.Item("APINF")), 0, Fila.Item("APINF"))

            End If

            Dim iRiesgoCliente As Double
            Dim iDaus As Integer
            Dim iIncap As Integer

            ' CType rounds to the nearest integer with ties to even, so a DAUS Total of 6.3332
            ' becomes 6 and 2.5 becomes 2.
            iDaus = CType(oConceptos.Item("DAUS").Total, Integer)
            iIncap = CType(oConceptos.Item("DINCAP").Total, Integer)

            ' The work-risk percent comes from the first employer-registration row for the worker
            ' key; with no row it is 0 and PRT is 0.
            Filas = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")

            If Filas.Length > 0 Then
                Dim Fila As System.Data.DataRow
                Fila = Filas(0)
                iRiesgoCliente = Fila.Item("RIESGO_TRABAJO")
            Else
                iRiesgoCliente = 0
            End If

            ' PCFP, PCPP, PPDP and PCRPP subtract only incapacity days, while PRT, PIVP, PGUAR and
            ' PCVP subtract incapacity plus absence days. With 15 period days, 2 incapacity days
            ' and 3 absence days, the first group uses 13 days and the second 10.
            Dim PCFP As Double = dblSalary * (oPERIODO.Dias - iIncap) * (iCFP / 100)

            Dim PCPP As Double
            ' Only the part of the integrated salary above the three-times threshold is charged.
            ' With a reference amount of 100, threshold 300, salary 400, 15 days and a rate of
            ' 1.1: PCPP = 100 × 15 × 0.011 = 16.5. Salaries at or below the threshold give 0.
            If mTRABAJADOR.SueldoIntegrado > V3UMA Then
                PCPP = (mTRABAJADOR.SueldoIntegrado - V3UMA) * (oPERIODO.Dias - iIncap) * (iCPP / 100)
            Else
                PCPP = 0
            End If

            ' PPDP and PCRPP charge the full integrated salary at their rates, with no threshold.
            Dim PPDP As Double = mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias - iIncap) * (iPDP / 100)
            Dim PCRPP As Double = mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias - iIncap) * (iCRPP / 100)
            Dim PRT As Double = mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias - (iIncap + iDaus)) * (iRiesgoCliente / 100)

            ''CALCULO EN ICSOE

            Dim PIVP As Double
            ' At or above the 25-times threshold, the base becomes the reference amount times the
            ' rate row's ivst value instead of the integrated salary. This comparison uses >=,
            ' while PCPP uses >.
            If mTRABAJADOR.SueldoIntegrado >= VUMA Then
                PIVP = dblSalary * iIVST * (oPERIODO.Dias - (iIncap + iDaus)) * (iIVP / 100)
            Else
                PIVP = mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias - (iIncap + iDaus)) * (iIVP / 100)
            End If


            ' PGUAR uses the full integrated salary with the absence-adjusted days and no
            ' threshold.
            Dim PGUAR As Double = mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias - (iIncap + iDaus)) * (iGUAR / 100)

            Dim PCVP As Double
            ' PCVP splits at the same threshold as PIVP, using the cvp rate instead of ivp.
            If mTRABAJADOR.SueldoIntegrado >= VUMA Then
                Dim DVIG_DVAC_DPEXT_Sueldo As Double = dblSalary * iIVST * (oPERIODO.Dias - (iIncap + iDaus)) * (iCVP / 100)
                Dim DVIG As Double = mCONCEPTOS.Item("DVIG").Total
                Dim DVAC As Double = mCONCEPTOS.Item("DVAC").Total
                Dim DPEND As Double = mCONCEPTOS.Item("DPEND").Total
                Dim APINF As Double = IAPINF / 100

                PCVP = DVIG_DVAC_DPEXT_Sueldo
            Else
                Dim DVIG_DVAC_DPEXT_Sueldo As Double = mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias - (iIncap + iDaus)) * (iCVP / 100)
                Dim DVIG As Double = mCONCEPTOS.Item("DVIG").Total
                Dim DVAC As Double = mCONCEPTOS.Item("DVAC").Total
                Dim DPEND As Double = mCONCEPTOS.Item("DPEND").Total
                Dim APINF As Double = IAPINF / 100

                PCVP = DVIG_DVAC_DPEXT_Sueldo

            End If


            ' PROIV and PROCV keep two components separately, while PIMSP receives the sum of all
            ' eight.
            mCONCEPTOS.Item("PROIV").Total = PIVP
            mCONCEPTOS.Item("PROCV").Total = PCVP

            mCONCEPTOS.Item("PIMSP").Total = PCFP + PCPP + PPDP + PCRPP + PRT + PIVP + PGUAR + PCVP

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' PINFP is the integrated salary times (period days minus the rounded DAUS Total) times 0.05.
    ''' A salary of 400, 15 days and 2 absence days give 400 × 13 × 0.05 = 260.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS)

        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'PROVISION DE INFONAVIT
            Dim iDaus As Integer
            iDaus = CType(oConceptos.Item("DAUS").Total, Integer)

            oConceptos.Item("PINFP").Total = (oTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - iDaus)) * 0.05


        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Spreads the yearly bonus days from the integration table over the days paid in the period
    ''' (DVIG plus DVAC plus DPEND) at the worker's daily salary.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS)

        'PROVISION DE AGUINALDO
        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim rw() As System.Data.DataRow
            Dim fPROVAGUI As Double

            ' Seniority counts completed years up to the period end, plus 1. A hire in December
            ' and a period ending the next January give 0 + 1 = 1.
            Dim iANTIG As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            'Dias de aguinaldo del trabajador
            rw = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & iANTIG & "'")
            ' The lookup matches the trimmed worker type and the seniority, compared as text. With
            ' 15 bonus days, 15 paid days and a daily salary of 200, the provision is 15 / 365 ×
            ' 15 × 200 ≈ 123.29. With no matching row, fPROVAGUI stays 0 and that 0 is stored.
            If rw.Length > 0 Then
                fPROVAGUI = CInt(rw(0).Item("dias_aguinaldo")) / 365 * (oConceptos.Item("DVIG").Total + oConceptos.Item("DVAC").Total + oConceptos.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            oConceptos.Item("PROAG").Total = fPROVAGUI

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same formula as PROAG but adds type 'O' absence rows to the paid days, counted
    ''' between the period's start and end dates rather than its cut dates. The result goes to AGUI.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS)

        'PROVISION DE AGUINALDO
        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim iDAGUI As Integer
            Dim oHaystring As String
            Dim rw() As System.Data.DataRow
            Dim fPROVAGUI As Double


            'DIAS DE AGUINALDO
            oHaystring = "(cve146='" & mTRABAJADOR.Clave & "') and (fha194>='" & Format(mPERIODO.FechaInicial, "dd/MM/yyyy") & _
                            "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo='O')"
            ' Each matching row adds one day, so 2 rows raise the day sum by 2 before the bonus
            ' factor applies.
            rw = gdtFALTAS.Select(oHaystring)
            iDAGUI = rw.Length

            'CALCULO DE AGUINALDO
            Dim iANTIG As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            'Dias de aguinaldo del trabajador
            rw = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & iANTIG & "'")
            If rw.Length > 0 Then
                fPROVAGUI = CInt(rw(0).Item("dias_aguinaldo")) / 365 * (oConceptos.Item("DVIG").Total + oConceptos.Item("DVAC").Total + oConceptos.Item("DPEND").Total + iDAGUI) * mTRABAJADOR.SueldoDiario
            End If
            oConceptos.Item("AGUI").Total = fPROVAGUI

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same shape as PROAG, with dias_vacaciones in place of the bonus days; a missing table row
    ''' leaves PVAC at 0.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS)


        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim rw() As System.Data.DataRow
            Dim fPROVVAC As Double

            'CALCULO DE VACACIONES
            Dim iANTIG As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            rw = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & iANTIG & "'")
            If rw.Length > 0 Then
                fPROVVAC = CInt(rw(0).Item("dias_vacaciones")) / 365 * (oConceptos.Item("DVIG").Total + oConceptos.Item("DVAC").Total + oConceptos.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            oConceptos.Item("PVAC").Total = fPROVVAC

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Takes the vacation-days provision and multiplies it by the row's prima percentage. With 12
    ''' days, 15 paid days, a daily salary of 200 and 25 percent: 12 / 365 × 15 × 200 × 0.25 ≈
    ''' 24.66. With no row, PROPV is set to 0.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS)

        Try
            'PROVISION DE VACACIONES
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim rw() As System.Data.DataRow
            Dim fPROVVAC As Double

            'CALCULO DE VACACIONES
            Dim iANTIG As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            rw = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & iANTIG & "'")
            If rw.Length > 0 Then
                Dim iDVAC As Integer = rw(0).Item("dias_vacaciones")
                Dim fPRIMAV As Double = rw(0).Item("porcentaje_prima")
                fPROVVAC = iDVAC / 365 * (oConceptos.Item("DVIG").Total + oConceptos.Item("DVAC").Total + oConceptos.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (fPRIMAV / 100)
            End If

            oConceptos.Item("PROPV").Total = fPROVVAC

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' SAR is the integrated salary times (period days minus the rounded DAUS Total) times 0.02. A
    ''' salary of 400, 15 days and 2 absence days give 400 × 13 × 0.02 = 104.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS)

        Try
            'PROVISION DE S.A.R.
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim fPROVSAR As Double
            Dim iDAUS As Integer = CType(oConceptos.Item("DAUS").Total, Integer)

            fPROVSAR = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - iDAUS) * 0.02

            oConceptos.Item("SAR").Total = fPROVSAR

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try

    End Function

#Region "Conceptos de Calculo"

    ''' <summary>
    ''' Sums every perception (type P) flagged Totaliza into PERC, and separately every perception
    ''' of class AJUSTE into NOGR. One concept can add to both.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS)

        'PERC subtotal de todas las percepciones
        Try
            Dim oCONCEPTO As CLS_CONCEPTO
            ' Both totals are reset first so that repeated runs over the same collection do not
            ' accumulate.
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0
            For Each oCONCEPTO In mCONCEPTOS
                If oCONCEPTO.TipoConcepto.Trim = "P" And oCONCEPTO.Totaliza = True Then
                    mCONCEPTOS.Item("PERC").Total += oCONCEPTO.Total
                End If

                If oCONCEPTO.TipoConcepto.Trim = "P" And oCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS.Item("NOGR").Total += oCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only a captured RPGR1 changes, and its Total becomes Cap1; otherwise the Total keeps
    ''' whatever it held.
    ''' </summary>
    Public Function c_RPGR1_RestaPGR1_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS)

        Try
            If mCONCEPTOS.Item("RPGR1").Capturado = True Then
                mCONCEPTOS.Item("RPGR1").Total = mCONCEPTOS.Item("RPGR1").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("c_RPGR1_RestaPGR1_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Resets DEDU, then sums the Totals of every deduction (type D) flagged Totaliza, comparing
    ''' types after trimming.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS)

        Try
            Dim oCONCEPTO As CLS_CONCEPTO

            mCONCEPTOS.Item("DEDU").Total = 0

            For Each oCONCEPTO In mCONCEPTOS
                If oCONCEPTO.TipoConcepto.Trim = "D" And oCONCEPTO.Totaliza = True Then
                    mCONCEPTOS.Item("DEDU").Total += oCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try

    End Function  'Deducciones

    ''' <summary>
    ''' Sets the net pay. A captured CHEQ takes its first nonzero capture value. Otherwise card and
    ''' cheque payees get PERC minus DEDU, so both must already be summed.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS)

        'CHEQ,TOTA totales cheque

        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            oCONCEPTOS = mCONCEPTOS
            If oCONCEPTOS.Item("CHEQ").Capturado Then
                ' Cap1, then Cap2, then Cap3 are tried in order; when all three are 0, the last
                ' branch sets the Total to Cap1, which is 0.
                If oCONCEPTOS.Item("CHEQ").Cap1 <> 0 Then
                    oCONCEPTOS.Item("CHEQ").Total = oCONCEPTOS.Item("CHEQ").Cap1
                ElseIf oCONCEPTOS.Item("CHEQ").Cap2 <> 0 Then
                    oCONCEPTOS.Item("CHEQ").Total = oCONCEPTOS.Item("CHEQ").Cap2
                ElseIf oCONCEPTOS.Item("CHEQ").Cap3 <> 0 Then
                    oCONCEPTOS.Item("CHEQ").Total = oCONCEPTOS.Item("CHEQ").Cap3
                ElseIf oCONCEPTOS.Item("CHEQ").Cap1 = 0 Then
                    oCONCEPTOS.Item("CHEQ").Total = oCONCEPTOS.Item("CHEQ").Cap1
                End If
            Else
                ' Payment types other than TARJETA or CHEQUE, compared case-insensitively after
                ' trimming, leave CHEQ untouched.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    If mPERIODO.IsPtu Then
                        Dim sSQL As String
                        ' In a PTU period, a worker with exactly one dbENC77 row where cve343 is
                        ' 'NO' gets the net in TOTA instead of CHEQ. Zero or several such rows
                        ' send it to CHEQ.
                        sSQL = "SELECT RTRIM(T.cve343) " & _
                                            "FROM dbENC77 T " & _
                                            "WHERE(T.cve107 = @clave) and (T.cve343 = 'NO')"
                        Dim CONN As New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                        Dim CMD As New SqlClient.SqlCommand
                        Dim dt As New DataTable
                        Dim da As New SqlClient.SqlDataAdapter(CMD)
                        ' This inner Try has no Catch. The Finally closes and disposes the
                        ' connection, command, table and adapter, and any error then reaches the
                        ' outer Catch.
                        Try
                            CONN.Open()

                            With CMD
                                .Connection = CONN
                                .CommandTimeout = 180
                                .CommandType = CommandType.Text
                                .CommandText = sSQL
                                ' The worker key goes in as a SQL parameter, not as text joined
                                ' into the query.
                                .Parameters.AddWithValue("@clave", mTRABAJADOR.Clave.Trim)
                            End With
                            da.Fill(dt)
                            If dt.Rows.Count = 1 Then
                                oCONCEPTOS.Item("TOTA").Total = oCONCEPTOS.Item("PERC").Total - oCONCEPTOS.Item("DEDU").Total
                            Else
                                oCONCEPTOS.Item("CHEQ").Total = oCONCEPTOS.Item("PERC").Total - oCONCEPTOS.Item("DEDU").Total
                            End If
                        Finally
                            CONN.Close()
                            CMD.Dispose()
                            dt.Dispose()
                            da.Dispose()
                            CONN.Dispose()
                        End Try
                    Else
                        oCONCEPTOS.Item("CHEQ").Total = oCONCEPTOS.Item("PERC").Total - oCONCEPTOS.Item("DEDU").Total
                    End If 'End IsPTU


                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try

    End Function ' Totales Cheque

    ''' <summary>
    ''' For card and cheque payees, CHEQ1 is PERC minus the Totals of concepts 51, 59, 65 and REDO,
    ''' so PERC must already be summed. Other payment types leave CHEQ1 unchanged.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS)

        Try


            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try

    End Function
#End Region


End Class
