' Payroll routines of CLS_BAHIA that each take a worker, a period and the period's concept
' collection, and write their results into concept Total values instead of returning them. Day
' counts come first: seventh-day, absence, special-permit, rest and incapacity days, with a
' captured value taking priority over the worker's own figure for DAUS and DINCAP. The provisions
' turn those day counts, the integrated or daily salary and rate rows into provision totals; the
' rate rows come from global DataTables, looked up by date or by worker type and seniority. PERC
' and DEDU are summed over the whole collection, and their difference is routed to one
' payment-method concept, so these run after every concept they add up. Every routine catches its
' own exceptions and shows them in a message box, and any totals written before the failure stay
' written.
Imports System
Imports LORVAVEX.ESPIRIT.MOD_ARCHIVOS.ARCHIVOS_ESPECIALES
Imports LORVAVEX.ESPIRIT.MOD_ARCHIVOS
Imports System.Data
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.NOMINA.LOGICA
Imports LORVAVEX.NOMINA.LOGICA.CALCULO
Imports System.Math

Partial Public Class CLS_BAHIA : Implements I_FORMULARIO


    ''' <summary>
    ''' Sets SEPD from the nominal days, or from DVIG when gPARAMS02.PagoVigencia is anything other
    ''' than "NO". In the "NO" case it also scales several day concepts in place and rebuilds DAUS
    ''' from them. The scaling multiplies the current totals, so each further call scales them
    ''' again, and the day concepts must already hold their base counts when it runs.
    ''' </summary>
    Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
            oTRABAJADOR = mTRABAJADOR
            Dim oCONCEPTOS = mCONCEPTOS

            Dim septimo
            If gPARAMS02.PagoVigencia = "NO" Then
                septimo = oCONCEPTOS("DNOM").Total / 6
            Else
                septimo = oCONCEPTOS("DVIG").Total / 6
            End If

            ' Cap1 gets DNOM / 6 whatever PagoVigencia holds, and Total the sixth of the days
            ' PagoVigencia picks. Example: with PagoVigencia "SI" and DVIG = 12, SEPD.Total = 2.
            oCONCEPTOS("SEPD").Cap1 = oCONCEPTOS("DNOM").Total / 6
            oCONCEPTOS("SEPD").Total = septimo

            If gPARAMS02.PagoVigencia = "NO" Then

                ' Each day total of at least 1 is multiplied by 1.1666, and anything below 1,
                ' fractions such as 0.8 included, becomes 0. Example: DIASF 3 becomes 3.4998,
                ' while DIASF 0.8 becomes 0.
                oCONCEPTOS("DIASF").Total = IIf(oCONCEPTOS("DIASF").Total >= 1, oCONCEPTOS("DIASF").Total * 1.1666, 0)
                oCONCEPTOS("DIASM").Total = IIf(oCONCEPTOS("DIASM").Total >= 1, oCONCEPTOS("DIASM").Total * 1.1666, 0)
                oCONCEPTOS("DIAST").Total = IIf(oCONCEPTOS("DIAST").Total >= 1, oCONCEPTOS("DIAST").Total * 1.1666, 0)
                oCONCEPTOS("DIASO").Total = IIf(oCONCEPTOS("DIASO").Total >= 1, oCONCEPTOS("DIASO").Total * 1.1666, 0)
                oCONCEPTOS("DIASP").Total = IIf(oCONCEPTOS("DIASP").Total >= 1, oCONCEPTOS("DIASP").Total * 1.1666, 0)
                oCONCEPTOS("DIASR").Total = IIf(oCONCEPTOS("DIASR").Total >= 1, oCONCEPTOS("DIASR").Total * 1.1666, 0)
                oCONCEPTOS("DIASS").Total = IIf(oCONCEPTOS("DIASS").Total >= 1, oCONCEPTOS("DIASS").Total * 1.1666, 0)
                oCONCEPTOS("DIASC").Total = IIf(oCONCEPTOS("DIASC").Total >= 1, oCONCEPTOS("DIASC").Total * 1.1666, 0)
                oCONCEPTOS("DDESC").Total = IIf(oCONCEPTOS("DDESC").Total >= 1, oCONCEPTOS("DDESC").Total * 1.1666, 0)
                oCONCEPTOS("DIASX").Total = IIf(oCONCEPTOS("DIASX").Total >= 1, oCONCEPTOS("DIASX").Total * 1.1666, 0)
                oCONCEPTOS("DVAC").Total = IIf(oCONCEPTOS("DVAC").Total >= 1, oCONCEPTOS("DVAC").Total * 1.1666, 0)

                ' DAUS is rebuilt from the scaled DIASF, DIASM, DIAST, DIASO, DIASP, DIASR and
                ' DIASS plus the unscaled DINCAP; DIASC, DDESC, DIASX and DVAC are scaled but not
                ' added. Example: DIASF 3 and DINCAP 2 with the rest at zero give DAUS 5.4998.
                ' c_DAUS_DiasAusentismos also writes DAUS.Total, so whichever of the two runs
                ' later decides the value.
                oCONCEPTOS("DAUS").Total = oCONCEPTOS("DIASF").Total + oCONCEPTOS("DINCAP").Total + oCONCEPTOS("DIASM").Total + oCONCEPTOS("DIAST").Total + oCONCEPTOS("DIASO").Total + oCONCEPTOS("DIASP").Total + _
                                         oCONCEPTOS("DIASR").Total + oCONCEPTOS("DIASS").Total


            End If
        Catch ex As Exception
            ' A failure partway through the scaling leaves the day totals already scaled in their
            ' new state.
            MessageBox.Show("c_SEPD_SeptimoDia (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                             ByVal mPERIODO As CLS_PERIODO, _
                                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim oTRABAJADOR = mTRABAJADOR
            Dim oCONCEPTOS = mCONCEPTOS

            ' A capture wins when Cap1 is non-zero or Capturado is set, so a deliberately captured
            ' 0 still overrides the worker's figure. Only Cap1 = 0 with Capturado False falls
            ' through to DiasAusentismo.
            If oCONCEPTOS("DAUS").Cap1 <> 0 Or oCONCEPTOS("DAUS").Capturado = True Then
                oCONCEPTOS("DAUS").Total = oCONCEPTOS("DAUS").Cap1
            Else
                oCONCEPTOS("DAUS").Total = oTRABAJADOR.DiasAusentismo
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function



    ''' <summary>
    ''' Counts the worker's absence rows of type 'PE' dated within the period, both end dates
    ''' included, and stores that count as DPE.
    ''' </summary>
    Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                             ByVal mPERIODO As CLS_PERIODO, _
                                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim oTRABAJADOR = mTRABAJADOR
            Dim oCONCEPTOS = mCONCEPTOS
            Dim oPERIODO = mPERIODO
            Dim DV As Integer
            MessageBox.Show("FechaInicial : " & oPERIODO.FechaInicial & "   FechaFinal : " & oPERIODO.FechaFinal)
            ' When GetAusentismos returns Nothing, DV keeps its default of 0 and DPE.Total is set
            ' to 0.
            Dim DTAU As DataTable = oTRABAJADOR.GetAusentismos
            If DTAU IsNot Nothing Then
                ' The filter is a DataTable.Select expression with #-delimited date literals in
                ' month/day/year order, so the comparisons hold only if the period dates are
                ' written in that order.
                Dim strWhere As String = "(fecha_ausentismo>=#" & Format(oPERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(oPERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                ' Each matching row adds one day, so two rows on the same date count as two.
                ' Example: PE rows on three dates inside the period, one of them entered twice,
                ' give DV = 4.
                DV = DTAU.Select(strWhere).Length
            End If
            MessageBox.Show("FechaInicial : " & oPERIODO.FechaInicial & "   FechaFinal : " & oPERIODO.FechaFinal & "  total: " & DV)
            oCONCEPTOS("DPE").Total = DV

        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' Copies the worker's rest days with no capture check, unlike DAUS and DINCAP.
            mCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                                         ByVal mPERIODO As CLS_PERIODO, _
                                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim oCONCEPTOS = mCONCEPTOS

            ' This follows the same capture rule as DAUS. A non-zero Cap1 or a set Capturado flag
            ' takes the captured value; otherwise DiasIncapacidad comes from the worker.
            If oCONCEPTOS("DINCAP").Cap1 <> 0 Or oCONCEPTOS("DINCAP").Capturado = True Then
                oCONCEPTOS("DINCAP").Total = oCONCEPTOS("DINCAP").Cap1
            Else
                oCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

#Region " PROVISIONES "

    ''' <summary>
    ''' Builds PIMSP as the sum of eight partial amounts. Each amount is a salary base times a day
    ''' count times a percentage rate. Two of the parts are also written on their own, as PROIV and
    ''' PROCV. The method reads the DAUS and DINCAP totals, so those must be computed for the worker
    ''' before it runs.
    ''' </summary>
    Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim oPERIODO = mPERIODO
            Dim oCONCEPTOS = mCONCEPTOS

            ' The base is gPARAMS02.UMA_Diario when the PIMSP concept's AplicaUma is "SI", and
            ' gPARAMS02.SalarioMinimoDf otherwise. The two thresholds below are 25 and 3 times
            ' that base; for example, a base of 100 gives 2500 and 300.
            Dim UMA As Double = IIf(oCONCEPTOS("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim SBColumnaB As Double = UMA * 25
            Dim SBColumnaC As Double = UMA * 3

            Dim strWhere As String = "FECHA<=#" & oPERIODO.FechaFinal.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#"
            Dim strSort As String = "FECHA DESC"
            Dim DR As DataRow
            ' The rows are sorted newest first, so DRS(0) is the latest rate row dated at or
            ' before the period's final date. If no row matches, every rate stays 0 and only the
            ' work-risk part can be non-zero.
            Dim DRS() As DataRow = dbPORCIMSS.Select(strWhere, strSort)
            Dim PORCIMSS_CFP As Double
            Dim PORCIMSS_CPP As Double
            Dim PORCIMSS_PDP As Double
            Dim PORCIMSS_CRPP As Double
            Dim PORCIMSS_IVP As Double
            Dim PORCIMSS_GUARD As Double
            Dim PORCIMSS_IVST As Double
            Dim PORCIMSS_RETIRO As Double
            Dim PORCIMSS_CVP As Double
            Dim PORCIMSS_APINF As Double

            If DRS.Length > 0 Then
                DR = DRS(0)
                ' The cfp to ivst columns are read without a null check, so a DBNull in any of
                ' them raises a cast error. The handler then shows the error and none of the
                ' output concepts is written. Retiro, cvp and APINF fall back to 0 instead.
                PORCIMSS_CFP = DR.Item("cfp")
                PORCIMSS_CPP = DR.Item("cpp")
                PORCIMSS_PDP = DR.Item("pdp")
                PORCIMSS_CRPP = DR.Item("crpp")
                PORCIMSS_IVP = DR.Item("ivp")
                PORCIMSS_GUARD = DR.Item("guard")
                PORCIMSS_IVST = DR.Item("ivst")
                PORCIMSS_RETIRO = IIf(Not IsDBNull(DR.Item("retiro")), DR.Item("retiro"), 0)
                PORCIMSS_CVP = IIf(Not IsDBNull(DR.Item("cvp")), DR.Item("cvp"), 0)
                PORCIMSS_APINF = IIf(Not IsDBNull(DR.Item("APINF")), DR.Item("APINF"), 0)
            End If

            ' Assigning these Double totals to Integer rounds them to the nearest whole number,
            ' with ties going to the even number. A DAUS of 5.4998 from c_SEPD_SeptimoDia
            ' therefore counts as 5 days here, and 2.5 would count as 2.
            Dim DAUS As Integer = oCONCEPTOS("DAUS").Total
            Dim DINCAP As Integer = oCONCEPTOS("DINCAP").Total

            Dim RIESGO_TRABAJO As Double
            Dim DTBUS_REP As DataTable = gdtREgPATRONALES
            ' The work-risk percentage comes from the first gdtREgPATRONALES row whose
            ' CLAVE_TRABAJADOR equals the worker's key. With no such row, pMC17 is 0.
            DRS = DTBUS_REP.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If DRS.Length > 0 Then
                DR = DRS(0)
                RIESGO_TRABAJO = DR.Item("RIESGO_TRABAJO")
            Else
                RIESGO_TRABAJO = 0
            End If

            ' pMC13 to pMC16 subtract only incapacity days from the period days. pMC17 to pMC19
            ' and pRecargoPositivo subtract incapacity plus absence days. If those days exceed
            ' oPERIODO.Dias, the day factor and so the part turn negative.
            Dim pMC13 As Double = UMA * (oPERIODO.Dias - DINCAP) * (PORCIMSS_CFP / 100)

            Dim pMC14 As Double
            ' pMC14 applies the cpp rate only to the part of the integrated salary above the 3x
            ' threshold. Example: base 100, SueldoIntegrado 400, 15 days, no incapacity and cpp 1
            ' give (400 - 300) x 15 x 0.01 = 15. Any salary of 300 or less gives 0.
            If mTRABAJADOR.SueldoIntegrado > SBColumnaC Then
                pMC14 = (mTRABAJADOR.SueldoIntegrado - SBColumnaC) * (oPERIODO.Dias - DINCAP) * (PORCIMSS_CPP / 100)
            Else
                pMC14 = 0
            End If

            Dim pMC15 As Double = mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias - DINCAP) * (PORCIMSS_PDP / 100)
            Dim pMC16 As Double = mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias - DINCAP) * (PORCIMSS_CRPP / 100)
            Dim pMC17 As Double = mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias - (DINCAP + DAUS)) * (RIESGO_TRABAJO / 100)

            Dim pMC18 As Double
            ' At or above the 25x threshold, the salary base becomes the base times the row's ivst
            ' value, both here and for pRecargoPositivo below. Under the threshold, the integrated
            ' salary is used.
            If mTRABAJADOR.SueldoIntegrado >= SBColumnaB Then
                pMC18 = UMA * PORCIMSS_IVST * (oPERIODO.Dias - (DINCAP + DAUS)) * (PORCIMSS_IVP / 100)
            Else
                pMC18 = mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias - (DINCAP + DAUS)) * (PORCIMSS_IVP / 100)
            End If

            Dim pMC19 As Double = mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias - (DINCAP + DAUS)) * (PORCIMSS_GUARD / 100)

            Dim pRecargoNegativo As Double
            Dim pRecargoPositivo As Double
            Dim pAportacionPer As Double
            Dim pAportacionEmp As Double
            If mTRABAJADOR.SueldoIntegrado >= SBColumnaB Then
                pRecargoPositivo = UMA * PORCIMSS_IVST * (oPERIODO.Dias - (DINCAP + DAUS)) * (PORCIMSS_CVP / 100)

                pRecargoNegativo = oCONCEPTOS("DNOM").Total - oCONCEPTOS("DNOM").Total * (oPERIODO.Dias_Mes - oCONCEPTOS("DPEND").Total)
                pAportacionEmp = oCONCEPTOS("DNOM").Total - oCONCEPTOS("DNOM").Total * (oPERIODO.Dias_Mes - oCONCEPTOS("DPEND").Total)
                pAportacionPer = oCONCEPTOS("DNOM").Total * (PORCIMSS_APINF / 100)
            Else
                pRecargoPositivo = mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias - (DINCAP + DAUS)) * (PORCIMSS_CVP / 100)

                pRecargoNegativo = mTRABAJADOR.SueldoIntegrado * oPERIODO.Dias_Mes - mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias_Mes - oCONCEPTOS("DNOM").Total - oCONCEPTOS("DPEND").Total)
                pAportacionEmp = mTRABAJADOR.SueldoIntegrado - mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias_Mes - oCONCEPTOS("DNOM").Total - oCONCEPTOS("DPEND").Total)
                pAportacionPer = mTRABAJADOR.SueldoIntegrado * (PORCIMSS_APINF / 100)
            End If


            ' Only these three concepts are written, and only here at the end, so a failure
            ' anywhere above leaves their previous totals in place.
            oCONCEPTOS("PROIV").Total = pMC18
            oCONCEPTOS("PROCV").Total = pRecargoPositivo
            oCONCEPTOS("PIMSP").Total = pMC13 + pMC14 + pMC15 + pMC16 + pMC17 + pMC18 + pMC19 + pRecargoPositivo

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                                            ByVal mPERIODO As CLS_PERIODO, _
                                                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR = mTRABAJADOR
            Dim oCONCEPTOS = mCONCEPTOS

            Dim DAUS As Integer = oCONCEPTOS("DAUS").Total
            ' Integrated salary times the period days less absence days times 0.05, with no
            ' capture check or lookup. Example: salary 400, 15 days and 1 absence day give 400 x
            ' 14 x 0.05 = 280.
            oCONCEPTOS("PINFP").Total = oTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - DAUS) * 0.05

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The seniority calculation and table lookup in this method are repeated in the next three
    ''' methods; only the column used and the target concept change.
    ''' </summary>
    Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                                           ByVal mPERIODO As CLS_PERIODO, _
                                                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS = mCONCEPTOS

            Dim ANTIERiOR As Integer
            ' DateDiff by year counts calendar-year boundaries crossed, so one is taken off when
            ' the anniversary has not yet been reached. The + 1 makes the first year 1.
            ANTIERiOR = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
            ' Example: a worker evaluated three calendar years after the hire year, but before the
            ' hire day-of-year, gets DateDiff 3 and so 4. That drops to 3 because the third
            ' anniversary falls after FechaFinal. The result is the service year in progress, and
            ' it rises on the anniversary date itself.
            If DateAdd(DateInterval.Year, ANTIERiOR - 1, mTRABAJADOR.FechaIngreso) > mPERIODO.FechaFinal Then ANTIERiOR -= 1

            Dim PROVABONOAG As Double
            ' The row must match the trimmed worker type and exactly this seniority value,
            ' compared as text. If no row matches, 0 is written, so a missing table row shows up
            ' as a zero provision.
            Dim strWhere As String = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANTIERiOR & "'"
            Dim DR As DataRow
            Dim DRS As DataRow() = dbTIPOSINTEGRACION.Select(strWhere)

            If DRS.Length > 0 Then
                DR = DRS(0)
                ' The yearly entitlement days are prorated over 365 by nominal plus pending days
                ' and priced at the daily salary. Example: dias_aguinaldo 15, DNOM 15, DPEND 0 and
                ' SueldoDiario 300 give 15 / 365 x 15 x 300 = about 184.93.
                PROVABONOAG = ((CInt(DR("dias_aguinaldo")) / 365) * (oCONCEPTOS("DNOM").Total + oCONCEPTOS("DPEND").Total)) * mTRABAJADOR.SueldoDiario
            End If


            oCONCEPTOS("PROAG").Total = PROVABONOAG

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the same seniority lookup and prorated formula as c_PROAG_PROVISION_AGUINALDO_ but
    ''' stores the result in AGUI, so both concepts get equal values from equal inputs.
    ''' </summary>
    Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                                           ByVal mPERIODO As CLS_PERIODO, _
                                                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS = mCONCEPTOS

            Dim ANTIERiOR As Integer
            ANTIERiOR = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
            If DateAdd(DateInterval.Year, ANTIERiOR - 1, mTRABAJADOR.FechaIngreso) > mPERIODO.FechaFinal Then ANTIERiOR -= 1

            Dim PROVABONOAG As Double
            Dim strWhere As String = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANTIERiOR & "'"
            Dim DR As DataRow
            Dim DRS As DataRow() = dbTIPOSINTEGRACION.Select(strWhere)

            If DRS.Length > 0 Then
                DR = DRS(0)
                PROVABONOAG = ((CInt(DR("dias_aguinaldo")) / 365) * (oCONCEPTOS("DNOM").Total + oCONCEPTOS("DPEND").Total)) * mTRABAJADOR.SueldoDiario
            End If


            oCONCEPTOS("AGUI").Total = PROVABONOAG

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                                       ByVal mPERIODO As CLS_PERIODO, _
                                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS = mCONCEPTOS
            Dim ANTIERiOR As Integer
            ANTIERiOR = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
            If DateAdd(DateInterval.Year, ANTIERiOR - 1, mTRABAJADOR.FechaIngreso) > mPERIODO.FechaFinal Then ANTIERiOR -= 1

            Dim PROVVACACIONES As Double
            Dim strWhere As String = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANTIERiOR & "'"
            Dim DR As DataRow
            Dim DRS() As DataRow = dbTIPOSINTEGRACION.Select(strWhere)

            If DRS.Length > 0 Then
                DR = DRS(0)
                ' This is the same proration, using dias_vacaciones. Example: 12 entitlement days,
                ' DNOM 15, DPEND 0 and SueldoDiario 300 give 12 / 365 x 15 x 300 = about 147.95.
                PROVVACACIONES = ((CInt(DR("dias_vacaciones")) / 365) * (oCONCEPTOS("DNOM").Total + oCONCEPTOS("DPEND").Total)) * mTRABAJADOR.SueldoDiario
            End If


            oCONCEPTOS("PVAC").Total = PROVVACACIONES

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                                       ByVal mPERIODO As CLS_PERIODO, _
                                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS = mCONCEPTOS
            Dim ANTIERiOR As Integer
            ANTIERiOR = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
            If DateAdd(DateInterval.Year, ANTIERiOR - 1, mTRABAJADOR.FechaIngreso) > mPERIODO.FechaFinal Then ANTIERiOR -= 1

            Dim PROVPRIMAVACACIONES As Double
            Dim strWhere As String = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANTIERiOR & "'"
            Dim DR As DataRow
            Dim DRS() As DataRow = dbTIPOSINTEGRACION.Select(strWhere)
            If DRS.Length > 0 Then
                DR = DRS(0)
                Dim vac As Integer = CInt(DR("dias_vacaciones"))
                Dim porc As Double = CDbl(DR("porcentaje_prima"))
                ' The vacation proration is multiplied by porcentaje_prima taken as a percentage.
                ' Example: the 147.95 case above with porcentaje_prima 25 gives PROPV of about
                ' 36.99.
                PROVPRIMAVACACIONES = ((vac / 365) * (oCONCEPTOS("DNOM").Total + oCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario) * (porc / 100)
            End If

            oCONCEPTOS("PROPV").Total = PROVPRIMAVACACIONES

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                               ByVal mPERIODO As CLS_PERIODO, _
                                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim oTRABAJADOR = mTRABAJADOR
            Dim oCONCEPTOS = mCONCEPTOS

            Dim DAUS As Integer = oCONCEPTOS("DAUS").Total

            ' Same shape as PINFP but with 0.02: salary 400, 15 days and 1 absence day give 400 x
            ' 14 x 0.02 = 112.
            Dim PROVSAR As Double = oTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - DAUS) * 0.02


            oCONCEPTOS("SAR").Total = PROVSAR

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums perceptions over the whole collection. It must run after every concept it adds has its
    ''' Total, and before c_CHEQ_NOMINA_ELECTRONICA_ reads PERC.
    ''' </summary>
    Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS = mCONCEPTOS
            Dim oCONCEPTO As CLS_CONCEPTO

            ' Both totals are reset first, so running the method again recomputes them instead of
            ' adding onto the earlier sums.
            oCONCEPTOS("PERC").Total = 0
            oCONCEPTOS("NOGR").Total = 0
            For Each oCONCEPTO In oCONCEPTOS
                If oCONCEPTO.TipoConcepto.Trim = "P" And oCONCEPTO.Totaliza = True Then
                    oCONCEPTOS("PERC").Total += oCONCEPTO.Total
                End If

                ' NOGR collects "P" concepts of class AJUSTE whether or not Totaliza is set, so an
                ' adjustment that also totalizes counts in both NOGR and PERC.
                If oCONCEPTO.TipoConcepto.Trim = "P" And oCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    oCONCEPTOS("NOGR").Total += oCONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim oCONCEPTOS = mCONCEPTOS
            Dim oCONCEPTO As CLS_CONCEPTO

            ' Uses the same reset-then-sum pattern as PERC, over "D" concepts that have Totaliza
            ' set.
            oCONCEPTOS("DEDU").Total = 0
            For Each oCONCEPTO In oCONCEPTOS
                If oCONCEPTO.TipoConcepto.Trim = "D" And oCONCEPTO.Totaliza = True Then
                    oCONCEPTOS("DEDU").Total += oCONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Routes net pay, PERC minus DEDU, into at most one of TARJ, CHEQ or TOTA, chosen by the
    ''' worker's payment type.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim oCONCEPTOS = mCONCEPTOS
            Dim TOTAL As Double = oCONCEPTOS("PERC").Total - oCONCEPTOS("DEDU").Total

            ' All three are cleared first, so a payment type that changed between runs leaves no
            ' stale amount. A TipoPago other than the three handled values leaves all three at 0.
            oCONCEPTOS("CHEQ").Total = 0
            oCONCEPTOS("TOTA").Total = 0
            oCONCEPTOS("TARJ").Total = 0

            ' TipoPago is trimmed and upper-cased before comparison, so "tarjeta " matches
            ' "TARJETA".
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                oCONCEPTOS("TARJ").Total = TOTAL
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                oCONCEPTOS("CHEQ").Total = TOTAL
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                oCONCEPTOS("TOTA").Total = TOTAL
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
