' Computes one worker's payroll concepts for one period by reading and writing the Total and Cap1
' of entries in a shared concept collection keyed by short codes. The day-count functions fill
' DVIG, SEPD, DAUS, DPE, DDESC and DINCAP. The provision functions later read DAUS, DINCAP, DNOM
' and DPEND from the same collection, so the day counts must run first. c_SEPD_SeptimoDia and
' c_DAUS_DiasAusentismos both write DAUS, so whichever runs later sets the value the provisions
' see. The percepciones total sums the whole collection and belongs after every concept it adds
' up. Every function catches its own exceptions and shows them in a message box.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms

Namespace Global.LORVAVEX.ESPIRIT.CALCULO
Namespace FORMULAS
    Partial Public Class CLS_CRYSTAL_VTA_CV
        Implements I_FORMULARIO

#Region "VARIABLES"

#End Region

#Region "GLOBALES"
        ''' <summary>
        ''' DVIG is either the captured value or the worker's days worked less leave-type days,
        ''' optionally reset to the full days worked, and never negative.
        ''' </summary>
        Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
            Dim vTRABAJADOR As CLS_TRABAJADORc
            Dim vPERIODO As CLS_PERIODO
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim mfaltas As Double = 0
            Dim mDias_A_descontar As Double = 0

            'Cambio de lógica, toma la captura de vigencia para la quincena en base a faltas
            Try

                vTRABAJADOR = mTRABAJADOR
                vPERIODO = mPERIODO
                vCONCEPTOS = mCONCEPTOS
                ' A captured DVIG is taken from Cap1 as it stands, and none of the adjustments
                ' below are applied to it.
                If vCONCEPTOS("DVIG").Capturado Then
                    vCONCEPTOS("DVIG").Total = vCONCEPTOS("DVIG").Cap1
                Else
                    ' Only these three totals are subtracted. For example, 15 days worked with
                    ' DVAC 2, DIASC 1 and DPXP 0 gives DVIG 12.
                    mfaltas = vCONCEPTOS("DVAC").Total + vCONCEPTOS("DIASC").Total + vCONCEPTOS("DPXP").Total
                    ' These five totals are never subtracted from DVIG. They only decide whether
                    ' the override below replaces it.
                    mDias_A_descontar = vCONCEPTOS("DIASF").Total + vCONCEPTOS("DIASO").Total + vCONCEPTOS("DIASP").Total + vCONCEPTOS("DIASR").Total + vCONCEPTOS("DIASS").Total
                    vCONCEPTOS("DVIG").Total = vTRABAJADOR.DiasTrabajados - mfaltas

                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' Mid takes the first character of the category. For example, in a "Q"
                        ' period with 16 days worked and 17 days to discount, DVIG becomes 16,
                        ' which discards the leave subtraction made above.
                        If Mid(vPERIODO.Categoria, 1, 1) = "Q" And mDias_A_descontar > vTRABAJADOR.DiasTrabajados Then
                            vCONCEPTOS("DVIG").Total = vTRABAJADOR.DiasTrabajados
                        End If
                    End If

                    ' Floors the result at zero, so 5 days worked against 7 leave days gives 0
                    ' rather than -2.
                    If vCONCEPTOS("DVIG").Total < 0 Then
                        vCONCEPTOS("DVIG").Total = 0
                    End If
                End If

            Catch ex As Exception
                MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & vTRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Sets SEPD to one sixth of the day counts and, as a side effect, overwrites the DAUS
        ''' total. Because SEPD reads DVIG, it must run after c_DVIG_DiasTrabajados.
        ''' </summary>
        Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

            Dim vTRABAJADOR As CLS_TRABAJADORc
            Dim vPERIODO As CLS_PERIODO
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim dp3 As Double = 0
            Dim dp31 As Double = 0

            Try

                vTRABAJADOR = mTRABAJADOR
                vPERIODO = mPERIODO
                vCONCEPTOS = mCONCEPTOS
                If gPARAMS02.PagoVigencia = "NO" Then
                    dp31 = vCONCEPTOS("DNOM").Total / 6
                Else
                    dp3 = vCONCEPTOS("DVIG").Total / 6
                End If
                ' Cap1 keeps DNOM/6 and Total keeps DVIG/6. For example, DNOM 15 and DVIG 12 give
                ' Cap1 2.5 and Total 2.
                vCONCEPTOS("SEPD").Cap1 = vCONCEPTOS("DNOM").Total / 6
                vCONCEPTOS("SEPD").Total = vCONCEPTOS("DVIG").Total / 6
                ' In seven-day periods both values are forced to zero, which overrides the
                ' division just made.
                If vPERIODO.Dias = 7 Then
                    vCONCEPTOS("SEPD").Cap1 = 0
                    vCONCEPTOS("SEPD").Total = 0
                End If

                ' With PagoVigencia "NO", DAUS becomes the sum of eight absence totals, including
                ' DINCAP. Otherwise it is fixed at 7. This replaces any value
                ' c_DAUS_DiasAusentismos wrote earlier.
                If gPARAMS02.PagoVigencia = "NO" Then
                    vCONCEPTOS("DAUS").Total = vCONCEPTOS("DIASF").Total + vCONCEPTOS("DINCAP").Total + vCONCEPTOS("DIASM").Total + vCONCEPTOS("DIAST").Total + vCONCEPTOS("DIASO").Total + vCONCEPTOS("DIASP").Total + vCONCEPTOS("DIASR").Total + vCONCEPTOS("DIASS").Total
                Else
                    vCONCEPTOS("DAUS").Total = 7
                End If

            Catch ex As Exception


                MessageBox.Show("c_SEPD_SeptimoDia (" & vTRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' DAUS takes the captured Cap1 when it is non-zero or flagged as captured. Otherwise it
        ''' takes the worker's DiasAusentismo.
        ''' </summary>
        Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
            Try

                Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


                ' Or evaluates both sides. A concept flagged Capturado with Cap1 0 therefore
                ' yields Total 0, even when the worker has absences recorded.
                If vCONCEPTOS("DAUS").Cap1 <> 0 Or vCONCEPTOS("DAUS").Capturado Then
                    vCONCEPTOS("DAUS").Total = vCONCEPTOS("DAUS").Cap1
                Else
                    vCONCEPTOS("DAUS").Total = vTRABAJADOR.DiasAusentismo
                End If


            Catch ex As Exception
                MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)

            End Try
        End Function

        ''' <summary>
        ''' Counts the worker's absence rows of type 'PE' whose date falls inside the period and
        ''' stores that count in DPE.
        ''' </summary>
        Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

            Try
                Dim i As Integer
                Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim vPERIODO As CLS_PERIODO = mPERIODO


                Dim dtTra As DataTable = vTRABAJADOR.GetAusentismos
                Dim strFilter As String
                ' When GetAusentismos returns Nothing, i keeps its default of 0, so DPE is set to
                ' 0 rather than left unchanged.
                If dtTra IsNot Nothing Then
                    ' Dates are written as MM/dd/yyyy between # signs, which DataTable filter
                    ' syntax reads as date literals. Both bounds are inclusive, so rows on the
                    ' first and last day of the period both count.
                    strFilter = "(fecha_ausentismo>=#" & Format(vPERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(vPERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                    ' Each matching row counts as one, so two 'PE' rows on the same date add 2.
                    i = dtTra.Select(strFilter).Length
                End If
                vCONCEPTOS("DPE").Total = i


            Catch ex As Exception
                MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)

            End Try

        End Function

        ''' <summary>
        ''' DDESC is copied straight from the worker's DiasDescanso, with no capture override.
        ''' </summary>
        Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

            Try

                mCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso

            Catch ex As Exception
                MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)

            End Try

        End Function

        ''' <summary>
        ''' Uses the same capture rule as DAUS: a non-zero or captured Cap1 wins, otherwise the
        ''' worker's DiasIncapacidad is used.
        ''' </summary>
        Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

            Try

                Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                If vCONCEPTOS("DINCAP").Cap1 <> 0 Or vCONCEPTOS("DINCAP").Capturado Then
                    vCONCEPTOS("DINCAP").Total = vCONCEPTOS("DINCAP").Cap1
                Else
                    vCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If

            Catch ex As Exception
                MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)

            End Try
        End Function

#End Region

#Region "IMSS"


        ''' <summary>
        ''' Builds PIMSP as the sum of eight terms. The rates come from the latest dbPORCIMSS row
        ''' and a per-worker risk rate. Terms prov1 to prov4 count period days less incapacity days,
        ''' while prov5, ivs, sar and csv also subtract the other absences. The ivs and csv parts
        ''' are also stored alone in PROIV and PROCV.
        ''' </summary>
        Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
            Dim cff_p, cef_e, sobc_p, psv_p, rt_p, invv_p, guar_p, invst_p, sar_p As Double
            Dim dias_mes, i, tantic As Integer
            Dim prov1, prov2, prov3, prov4, prov5, facsbc30, evals, ivs, csv As Double
            Dim cvp, apinf, uma As Double
            Dim dtrow As DataRow
            Dim dtRows() As DataRow

            Try
                Dim vPERIODO As CLS_PERIODO = mPERIODO
                Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                'Por el manejo de los tres topes
                uma = IIf(vCONCEPTOS("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' These are the two salary thresholds used below. With uma 100, facsbc30 is 2500
                ' and evals is 300.
                facsbc30 = uma * 25
                evals = uma * 3

                dias_mes = Date.DaysInMonth(Year(vPERIODO.FechaInicial), Month(vPERIODO.FechaInicial))
                i = 0
                ' Takes the most recent row dated no later than the period's end. With no row
                ' every rate stays 0, so only the work-risk term can be non-zero.
                dtRows = dbPORCIMSS.Select("FECHA<='" & vPERIODO.FechaFinal & "'", "FECHA DESC")
                If dtRows.Length > 0 Then
                    dtrow = dtRows(0)

                    ' These seven columns are assigned without a DBNull check. A null in any of
                    ' them makes the conversion to Double throw, so the catch runs and none of
                    ' PROIV, PROCV or PIMSP is written.
                    cff_p = dtrow("cfp")
                    cef_e = dtrow("cpp")
                    sobc_p = dtrow("pdp")
                    psv_p = dtrow("crpp")
                    invv_p = dtrow("ivp")
                    guar_p = dtrow("guard") 'Ramo de Seguro de Guarderias 
                    invst_p = dtrow("ivst")
                    sar_p = IIf(Not IsDBNull(dtrow("retiro")), dtrow("retiro"), 0)
                    cvp = IIf(Not IsDBNull(dtrow("cvp")), dtrow("cvp"), 0)
                    apinf = IIf(Not IsDBNull(dtrow("APINF")), dtrow("APINF"), 0)


                End If

                tantic = 0
                ' DIAS_AUS is DAUS less DINCAP, which counts absences apart from incapacity. For
                ' example, DAUS 3 and DINCAP 1 give DIAS_AUS 2 and dias_inc 1. The Double totals
                ' are rounded on conversion to Integer.
                Dim DIAS_AUS As Integer = vCONCEPTOS("DAUS").Total - vCONCEPTOS("DINCAP").Total
                Dim dias_inc As Integer = vCONCEPTOS("DINCAP").Total


                'busco la tabla de riesgo
                dtRows = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
                ' Only the first matching row is used. A worker with no row gets rate 0, so prov5
                ' is 0.
                If dtRows.Length > 0 Then
                    dtrow = dtRows(0)
                    rt_p = dtrow("RIESGO_TRABAJO")
                Else
                    rt_p = 0
                End If

                ' This term is based on uma, not salary. With uma 100, 15 period days, 1
                ' incapacity day and cff_p 20, it gives 100 × 14 × 0.20 = 280.
                prov1 = uma * (vPERIODO.Dias + tantic - dias_inc) * (cff_p / 100)

                If mTRABAJADOR.SueldoIntegrado > evals Then
                    ' Only the part of the salary above evals is charged. A salary of 500 against
                    ' evals of 300 leaves 200 per day at rate cef_e.
                    prov2 = (mTRABAJADOR.SueldoIntegrado - evals) * (vPERIODO.Dias + tantic - dias_inc) * (cef_e / 100)
                Else
                    prov2 = 0
                End If

                prov3 = mTRABAJADOR.SueldoIntegrado * (vPERIODO.Dias + tantic - dias_inc) * (sobc_p / 100)

                prov4 = mTRABAJADOR.SueldoIntegrado * (vPERIODO.Dias + tantic - dias_inc) * (psv_p / 100)

                ' Unlike prov1 to prov4, this subtracts every absence day, so 15 days with 1
                ' incapacity and 2 other absences leave 12 chargeable days.
                prov5 = mTRABAJADOR.SueldoIntegrado * (vPERIODO.Dias + tantic - (dias_inc + DIAS_AUS)) * (rt_p / 100)

                ' At or above facsbc30, the daily base switches from salary to uma × invst_p.
                If mTRABAJADOR.SueldoIntegrado >= facsbc30 Then
                    ivs = uma * invst_p * (vPERIODO.Dias - (dias_inc + DIAS_AUS)) * (invv_p / 100)
                Else
                    ivs = mTRABAJADOR.SueldoIntegrado * (vPERIODO.Dias + tantic - (dias_inc + DIAS_AUS)) * (invv_p / 100)
                End If

                ' This term multiplies the salary and the non-absent days by the guar_p rate.
                Dim sar As Double = mTRABAJADOR.SueldoIntegrado * (vPERIODO.Dias + tantic - (dias_inc + DIAS_AUS)) * (guar_p / 100)


                ' Uses the same base switch as ivs, with rate cvp.
                If mTRABAJADOR.SueldoIntegrado >= facsbc30 Then
                    csv = uma * invst_p * (vPERIODO.Dias + tantic - (dias_inc + DIAS_AUS)) * (cvp / 100)
                    Dim base As Double = vCONCEPTOS("DNOM").Total + vCONCEPTOS("DPEND").Total
                    Dim pvastot As Double = base * (apinf / 100)
                Else
                    csv = mTRABAJADOR.SueldoIntegrado * (vPERIODO.Dias + tantic - (dias_inc + DIAS_AUS)) * (cvp / 100)
                    Dim base As Double = mTRABAJADOR.SueldoIntegrado
                    Dim two7 As Double = vCONCEPTOS("DNOM").Total + vCONCEPTOS("DPEND").Total
                    Dim pvastot As Double = base * (apinf / 100)
                End If

                ' PROIV and PROCV receive ivs and csv alone, while PIMSP below also includes them
                ' in its sum.
                vCONCEPTOS("PROIV").Total = ivs
                vCONCEPTOS("PROCV").Total = csv

                vCONCEPTOS("PIMSP").Total = prov1 + prov2 + prov3 + prov4 + prov5 + ivs + sar + csv

            Catch ex As Exception
                MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' INFONAVIT provision: 5% of the integrated salary times the period days, plus an optional
        ''' extra day, less DAUS. For example, salary 400, 15 days, extra day 1 and DAUS 2 give 400
        ''' × 14 × 0.05 = 280.
        ''' </summary>
        Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
            Dim prov1 As Double
            Dim i, DIAS_AUS As Integer
            Try

                Dim vPERIODO As CLS_PERIODO = mPERIODO
                Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                Dim DIAS_MES As Integer
                DIAS_MES = Date.DaysInMonth(Year(vPERIODO.FechaInicial), Month(vPERIODO.FechaInicial))

                i = 0
                ' The extra day is added only when all of these hold: the period's starting month
                ' has 31 days, the category starts with "Q", the period is a month end, the worker
                ' type starts with "C", and PagoConfianza is set.
                If DIAS_MES = 31 And Mid(vPERIODO.Categoria, 1, 1) = "Q" And vPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                    i = 1
                End If

                DIAS_AUS = vCONCEPTOS("DAUS").Total

                prov1 = mTRABAJADOR.SueldoIntegrado * (vPERIODO.Dias + i - DIAS_AUS) * 0.05

                vCONCEPTOS("PINFP").Total = prov1

            Catch ex As Exception
                MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Aguinaldo provision: the days of aguinaldo for the worker's seniority are prorated over
        ''' 365, then multiplied by the paid days (DNOM plus DPEND) and the daily salary.
        ''' </summary>
        Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
            Dim dtrow As DataRow
            Dim dtRows() As DataRow
            Dim prov As Double
            Dim antig As Integer

            Try
                Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                ' DateDiff by year counts calendar year boundaries crossed, not full years served.
                ' Someone hired on a year's last day with a period ending the next day gets 1, so
                ' antig is 2.
                antig = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                ' Seniority is matched as quoted text against antiguedad. With no matching row,
                ' the provision is 0. For example, 15 aguinaldo days, 15 paid days and a daily
                ' salary of 200 give 15/365 × 15 × 200 ≈ 123.29.
                dtRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antig & "'")
                If dtRows.Length > 0 Then
                    dtrow = dtRows(0)
                    prov = ((CInt(dtrow("dias_aguinaldo")) / 365) * (vCONCEPTOS("DNOM").Total + vCONCEPTOS("DPEND").Total)) * mTRABAJADOR.SueldoDiario
                Else
                    prov = 0
                End If

                vCONCEPTOS("PROAG").Total = prov

            Catch ex As Exception
                MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Computes the same proration as c_PROAG_PROVISION_AGUINALDO_, but with seniority from
        ''' AniosCumplidos and an extra day added to the paid days under the same five conditions as
        ''' the INFONAVIT provision. The result goes to AGUI.
        ''' </summary>
        Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
            Dim dtrow As DataRow
            Dim dtRows() As DataRow
            Dim prov As Double
            Dim antig As Integer
            Dim tantic As Integer
            Dim dias_mes As Integer

            Try
                Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim vPERIODO As CLS_PERIODO = mPERIODO

                dias_mes = Date.DaysInMonth(Year(vPERIODO.FechaInicial), Month(vPERIODO.FechaInicial))

                tantic = 0
                If dias_mes = 31 And Mid(vPERIODO.Categoria, 1, 1) = "Q" And vPERIODO.IsMesFin And Mid(vTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                    tantic = 1
                End If

                antig = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                dtRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antig & "'")
                If dtRows.Length > 0 Then
                    dtrow = dtRows(0)
                    ' With tantic 1, the example of 15 aguinaldo days, 15 paid days and salary 200
                    ' becomes 15/365 × 16 × 200 ≈ 131.51. With no matching row, prov keeps its
                    ' default of 0.
                    prov = ((CInt(dtrow("dias_aguinaldo")) / 365) * (vCONCEPTOS("DNOM").Total + vCONCEPTOS("DPEND").Total + tantic)) * mTRABAJADOR.SueldoDiario
                End If

                vCONCEPTOS("AGUI").Total = prov

            Catch ex As Exception
                MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Vacation provision: the same proration and extra-day rule as AGUI, but using
        ''' dias_vacaciones. For example, 12 vacation days, 15 paid days and salary 200 give 12/365
        ''' × 15 × 200 ≈ 98.63 in PVAC.
        ''' </summary>
        Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
            Dim dtrow As DataRow
            Dim dtRows() As DataRow
            Dim prov As Double
            Dim antig As Integer
            Dim tantic As Integer
            Dim dias_mes As Integer

            Try
                Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim vPERIODO As CLS_PERIODO = mPERIODO

                dias_mes = Date.DaysInMonth(Year(vPERIODO.FechaInicial), Month(vPERIODO.FechaInicial))

                tantic = 0
                If dias_mes = 31 And Mid(vPERIODO.Categoria, 1, 1) = "Q" And vPERIODO.IsMesFin And Mid(vTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                    tantic = 1
                End If

                antig = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                dtRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antig & "'")
                If dtRows.Length > 0 Then
                    dtrow = dtRows(0)
                    prov = ((CInt(dtrow("dias_vacaciones")) / 365) * (vCONCEPTOS("DNOM").Total + vCONCEPTOS("DPEND").Total + tantic)) * mTRABAJADOR.SueldoDiario
                End If

                vCONCEPTOS("PVAC").Total = prov

            Catch ex As Exception
                MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Vacation premium provision: the vacation proration without any extra day, scaled by the
        ''' row's porcentaje_prima.
        ''' </summary>
        Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
            Dim dtrow As DataRow
            Dim dtRows() As DataRow
            Dim prov As Double

            Try
                Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim vPERIODO As CLS_PERIODO = mPERIODO

                Dim antig As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                dtRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antig & "'")
                If dtRows.Length > 0 Then
                    dtrow = dtRows(0)
                    Dim vPRI_VAC As Integer = dtrow("dias_vacaciones")
                    Dim vPORC_PV As Double = dtrow("porcentaje_prima")
                    ' Continuing the vacation example with a 25 percent premium gives about 98.63
                    ' × 0.25 ≈ 24.66. Because vPRI_VAC is an Integer, a fractional dias_vacaciones
                    ' would be rounded first.
                    prov = ((vPRI_VAC / 365) * (vCONCEPTOS("DNOM").Total + vCONCEPTOS("DPEND").Total)) * mTRABAJADOR.SueldoDiario * (vPORC_PV / 100)
                End If

                vCONCEPTOS("PROPV").Total = prov

            Catch ex As Exception
                MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' 2 percent of the integrated salary over the period days, plus the conditional extra day,
        ''' less DAUS. For example, 400 × (15 + 1 − 2) × 0.02 = 112.
        ''' </summary>
        Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
            Dim prov As Double
            Dim tantic As Integer
            Dim vDiasAusentismo As Integer
            Dim DIAS_MES As Integer

            Try
                Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim vPERIODO As CLS_PERIODO = mPERIODO


                DIAS_MES = Date.DaysInMonth(Year(vPERIODO.FechaInicial), Month(vPERIODO.FechaInicial))
                tantic = 0
                If DIAS_MES = 31 And Mid(vPERIODO.Categoria, 1, 1) = "Q" And vPERIODO.IsMesFin And Mid(vTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                    tantic = 1
                End If

                vDiasAusentismo = vCONCEPTOS("DAUS").Total
                prov = mTRABAJADOR.SueldoIntegrado * (vPERIODO.Dias + tantic - vDiasAusentismo) * (2 / 100)

                vCONCEPTOS("SAR").Total = prov

            Catch ex As Exception
                MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
            End Try
        End Function


#End Region

#Region "DIFERENCIAS"


        ''' <summary>
        ''' Sets AYDE to 210 only for an active worker of type "SAB" at company "003" and branch
        ''' "043", with each value trimmed. Any other worker's AYDE is left untouched rather than
        ''' cleared.
        ''' </summary>
        Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

            Try
                Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

                If vTRABAJADOR.Activo AndAlso vTRABAJADOR.TipoTrabajador.Trim = "SAB" _
                AndAlso (vTRABAJADOR.ClaveCompania.Trim = "003" And vTRABAJADOR.ClaveSucursal.Trim = "043") Then
                    vCONCEPTOS("AYDE").Total = 210
                End If

            Catch ex As Exception
                MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)

            End Try
        End Function

#End Region

#Region "TOTALES"

        ''' <summary>
        ''' PERC and NOGR are reset before the loop, so repeated runs do not accumulate. PERC then
        ''' sums every type "P" concept marked Totaliza, and NOGR sums type "P" concepts of class
        ''' "AJUSTE". A concept meeting both rules counts in both. For example, P concepts of 1000
        ''' and 50, both Totaliza with the 50 marked AJUSTE, give PERC 1050 and NOGR 50.
        ''' </summary>
        Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
            Try
                Dim mCONCEPTO As CLS_CONCEPTO

                mCONCEPTOS("PERC").Total = 0
                mCONCEPTOS("NOGR").Total = 0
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

End Namespace
End Namespace
