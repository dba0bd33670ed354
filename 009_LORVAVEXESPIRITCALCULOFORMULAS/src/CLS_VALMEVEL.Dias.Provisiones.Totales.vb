' Payroll formulas for one worker and one period, each reading and writing the Total or Cap1 of
' named entries in the concepts collection passed in. The day-count methods fill DAUS, DINCAP,
' DPE, DDESC and SEPD from captured values or worker data. The provision methods then read DAUS,
' DINCAP, DNOM and DPEND, along with the shared tables dbPORCIMSS, dbTIPOSINTEGRACION and
' gdtREgPATRONALES, so the day counts must be set first. PERC and DEDU sum the typed concepts, and
' the net-pay methods need both already computed. Every method catches its own errors and shows
' them in a message box, keeping whatever entries it wrote before the failure.
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports System.Math
Partial Public Class CLS_VALMEVEL
    Implements I_FORMULARIO
    ''' <summary>
    ''' Splits DNOM and DVIG into sixths, then either scales the individual day counters and
    ''' rebuilds DAUS from them, or forces DAUS to 7. Whichever branch runs, DAUS is overwritten, so
    ''' any value set earlier by c_DAUS_DiasAusentismos is replaced.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim trabajador As CLS_TRABAJADORc
        Try
            ' Assigned inside the Try so the Catch can put the worker's Clave in its message.
            trabajador = mTRABAJADOR
            Dim mensualizado As Double

            With mCONCEPTOS
                If gPARAMS02.PagoVigencia = "NO" Then
                    mensualizado = .Item("DNOM").Total / 6
                Else
                    mensualizado = .Item("DVIG").Total / 6
                End If
                ' Cap1 gets the DNOM share and Total the DVIG share, whatever PagoVigencia says.
                ' For example, DNOM 12 and DVIG 18 give Cap1 2 and Total 3.
                .Item("SEPD").Cap1 = .Item("DNOM").Total / 6
                .Item("SEPD").Total = .Item("DVIG").Total / 6


                ' VB's And does not short-circuit, so both tests are evaluated. Scaling happens
                ' only when PagoVigencia is exactly "NO" and DAUS is below 7.
                If gPARAMS02.PagoVigencia = "NO" And .Item("DAUS").Total < 7 Then
                    ' A counter of at least 1 is multiplied by 1.1666, and anything below 1,
                    ' fractions included, becomes 0. For example, 6 becomes 6.9996 and 0.5 becomes
                    ' 0.
                    .Item("DIASF").Total = IIf(.Item("DIASF").Total >= 1, .Item("DIASF").Total * 1.1666, 0)
                    .Item("DIASM").Total = IIf(.Item("DIASM").Total >= 1, .Item("DIASM").Total * 1.1666, 0)
                    .Item("DIAST").Total = IIf(.Item("DIAST").Total >= 1, .Item("DIAST").Total * 1.1666, 0)
                    .Item("DIASO").Total = IIf(.Item("DIASO").Total >= 1, .Item("DIASO").Total * 1.1666, 0)
                    .Item("DIASP").Total = IIf(.Item("DIASP").Total >= 1, .Item("DIASP").Total * 1.1666, 0)
                    .Item("DIASR").Total = IIf(.Item("DIASR").Total >= 1, .Item("DIASR").Total * 1.1666, 0)
                    .Item("DIASS").Total = IIf(.Item("DIASS").Total >= 1, .Item("DIASS").Total * 1.1666, 0)
                    .Item("DIASC").Total = IIf(.Item("DIASC").Total >= 1, .Item("DIASC").Total * 1.1666, 0)
                    .Item("DDESC").Total = IIf(.Item("DDESC").Total >= 1, .Item("DDESC").Total * 1.1666, 0)
                    .Item("DIASX").Total = IIf(.Item("DIASX").Total >= 1, .Item("DIASX").Total * 1.1666, 0)
                    .Item("DVAC").Total = IIf(.Item("DVAC").Total >= 1, .Item("DVAC").Total * 1.1666, 0)

                    ' The new DAUS sums DIASF, DINCAP, DIASM, DIAST, DIASO, DIASP, DIASR and DIASS
                    ' after scaling. DINCAP enters unscaled, and DIASC, DDESC, DIASX and DVAC are
                    ' scaled but left out of the sum.
                    .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                Else
                    .Item("DAUS").Total = 7   'ya no tiene Dias de Sudeldo, porque tuvo que ser suspendido sin goce de sueldo mucho tiempo
                End If
            End With
        Catch Exc As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & trabajador.Clave.Trim & "): " & Exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DAUS.Total from the captured Cap1 when it is nonzero or flagged Capturado, and
    ''' otherwise from the worker's DiasAusentismo.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim DiasFaltasOld As Double = .Item("DAUS").Cap1
                    If DiasFaltasOld <> 0 Or .Item("DAUS").Capturado Then   ' -- Si hay dias de faltas capturados, es porque hubo Vacaciones
                        ' With Capturado set, a captured 0 is kept as 0 rather than falling back
                        ' to the worker value.
                        .Item("DAUS").Total = .Item("DAUS").Cap1
                    Else    ' -- Solo aparecerá 1 día, y mas si se capturaron Abonos
                        .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                    End If
                End With
            End With
        Catch Exc As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & Exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts the worker's absence rows of type 'PE' dated inside the period and stores that count
    ''' in DPE.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim totDiasPE As Integer
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        ' Debug.WriteLine produces output only in builds that define DEBUG, so
                        ' this has no effect on the computed values.
                        System.Diagnostics.Debug.WriteLine("FechaInicial : " & .FechaInicial & "   FechaFinal : " & .FechaFinal)
                    End With
                    Dim ausentismos As DataTable
                    ausentismos = mTRABAJADOR.GetAusentismos()
                    ' When GetAusentismos returns Nothing, totDiasPE keeps its default of 0 and
                    ' DPE is written as 0.
                    If Not (ausentismos Is Nothing) Then
                        Dim filter As String
                        ' Dates are written as MM/dd/yyyy between # marks, the date literal form
                        ' of DataTable filter expressions. Both period ends are included.
                        filter = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND " & _
                                 "(fecha_ausentismo<=#" & Format(mPERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND " & _
                                 "(tipo_ausentismo IN ('PE'))"
                        ' The result is a row count, not a sum of days, so two rows on the same
                        ' date count as 2.
                        totDiasPE = ausentismos.Select(filter).Length
                    End If
                    With mPERIODO
                        System.Diagnostics.Debug.WriteLine("FechaInicial : " & .FechaInicial & "   FechaFinal : " & .FechaFinal & "  total: " & totDiasPE)
                    End With
                    .Item("DPE").Total = totDiasPE
                End With
            End With
        Catch Exc As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & Exc.Message)
        End Try
    End Function
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' Copies the worker's rest days straight into DDESC, replacing any earlier value.
            mCONCEPTOS.Item("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch exc As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies the same captured-value rule as DAUS: a nonzero Cap1 or the Capturado flag wins, and
    ''' otherwise the worker's DiasIncapacidad is used.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                Dim DINCAPOld As Double = .Item("DINCAP").Cap1
                If DINCAPOld <> 0 Or .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If
            End With

        Catch exc As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes eight contribution amounts from the dated rate row, the worker's integrated salary
    ''' and the period days net of DINCAP and, for some amounts, also DAUS. Their sum goes to PIMSP,
    ''' and two of them are also stored on their own in PROIV and PROCV.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO

                With mCONCEPTOS

                    ' The minimum-salary parameter sets the two salary thresholds, 3 and 25 times
                    ' its value, that switch the CPP, IVP and CVP formulas.
                    Dim smd As Double = gPARAMS02.SalarioMinimoDf
                    Dim sm25 As Double = smd * 25
                    Dim sm3 As Double = smd * 3
                    Dim row As DataRow
                    Dim rowReg As DataRow
                    Dim pctCfp As Double = 0
                    Dim pctCpp As Double = 0
                    Dim pctPdp As Double = 0
                    Dim pctCrpp As Double = 0
                    Dim pctRt As Double = 0
                    Dim pctIvp As Double = 0
                    Dim ssv As Double = 0
                    Dim ivst As Double = 0
                    Dim rp As Double = 0
                    Dim pctCvp As Double = 0
                    Dim apinf As Double = 0
                    ' Rates come from the newest row dated on or before the period's end.
                    ' With no such row every rate stays 0.
                    Dim rows() As DataRow = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                    If rows.Length > 0 Then
                        row = rows(0)
                        pctCfp = row("cfp")
                        pctCpp = row("cpp")
                        pctPdp = row("pdp")
                        pctCrpp = row("crpp")
                        pctIvp = row("ivp")
                        ssv = row("guard")
                        ivst = row("ivst")
                        ' Only retiro, cvp and APINF are guarded against DBNull. A null in any
                        ' other rate column fails the conversion and lands in the Catch before
                        ' PIMSP is written.
                        rp = IIf(Not IsDBNull(row("retiro")), row("retiro"), 0)
                        pctCvp = IIf(Not IsDBNull(row("cvp")), row("cvp"), 0)
                        apinf = IIf(Not IsDBNull(row("APINF")), row("APINF"), 0)
                    End If


                    ' Assigning the Double totals to Integer rounds them to the nearest whole
                    ' number, with halves going to even. For example, 6.9996 becomes 7 and 2.5
                    ' becomes 2.
                    Dim dna As Integer = .Item("DAUS").Total
                    Dim dii As Integer = .Item("DINCAP").Total
                    ' The first registration row for the worker's Clave supplies the
                    ' RIESGO_TRABAJO rate, and a worker with no row gets a rate of 0.
                    Dim rowsReg() As DataRow = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
                    If rowsReg.Length > 0 Then
                        rowReg = rowsReg(0)
                        pctRt = rowReg("RIESGO_TRABAJO")
                    Else
                        pctRt = 0
                    End If


                    '********************************************************************
                    ' PROVISION IMSS EN DXC *
                    '********************************************************************

                    Dim CFP As Double = smd * (mPERIODO.Dias - dii) * (pctCfp / 100)

                    Dim CPP As Double
                    ' Only the part of the integrated salary above 3 times the minimum pays CPP.
                    ' For example, minimum 100, salary 450, 15 days, no incapacity and rate 1.1
                    ' give (450-300)*15*0.011 = 24.75.
                    If mTRABAJADOR.SueldoIntegrado > sm3 Then      '//EXCEDENTE
                        CPP = (mTRABAJADOR.SueldoIntegrado - sm3) * (mPERIODO.Dias - dii) * (pctCpp / 100)
                    Else
                        CPP = 0
                    End If

                    ' PDP and CRPP subtract only incapacity days from the period, while RT, IVP,
                    ' SSVP and CVP below subtract both incapacity and DAUS.
                    Dim PDP As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - dii) * (pctPdp / 100)

                    Dim CRPP As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - dii) * (pctCrpp / 100)

                    Dim RT As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (dii + dna)) * (pctRt / 100)

                    Dim IVP As Double
                    ' At or above 25 times the minimum, the base switches from the salary to
                    ' minimum times ivst. The test here is >=, whereas the CPP test uses >.
                    If mTRABAJADOR.SueldoIntegrado >= sm25 Then    '//PROVISION
                        IVP = (smd * ivst * (mPERIODO.Dias - (dii + dna)) * (pctIvp / 100))
                    Else
                        IVP = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (dii + dna)) * (pctIvp / 100))
                    End If

                    Dim SSVP As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (dii + dna)) * (ssv / 100)

                    Dim CVP As Double
                    ' Uses the same threshold and base switch as IVP, but with the cvp rate.
                    If mTRABAJADOR.SueldoIntegrado >= sm25 Then    '//PROVISION
                        CVP = (smd * ivst * (mPERIODO.Dias - (dii + dna)) * (pctCvp / 100))
                        Dim A As Double = .Item("DNOM").Total
                        Dim B As Double = .Item("DPEND").Total
                        Dim CV As Double = apinf / 100
                    Else
                        CVP = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (dii + dna)) * (pctCvp / 100))
                        Dim AP As Double = mTRABAJADOR.SueldoIntegrado
                        Dim A As Double = .Item("DNOM").Total
                        Dim B As Double = .Item("DPEND").Total
                        Dim CV As Double = apinf / 100
                    End If

                    ' IVP and CVP are stored on their own and are also included in the PIMSP total
                    ' below.
                    .Item("PROIV").Total = IVP

                    .Item("PROCV").Total = CVP
                    .Item("PIMSP").Total = CFP + CPP + PDP + CRPP + RT + IVP + SSVP + CVP

                End With
            End With
        Catch Exc As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & Exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes 5% of the integrated salary for the period days less DAUS, with incapacity days not
    ''' subtracted. For example, 300 * (15 - 1) * 0.05 = 210.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim dna As Integer = .Item("DAUS").Total
                    Dim PROV_INF As Double
                    PROV_INF = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - dna) * 0.05
                    .Item("PINFP").Total = PROV_INF
                End With
            End With
        Catch exc As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Provisions the year-end bonus: the bonus days for the worker's type and seniority, prorated
    ''' over 365 by DNOM plus DPEND and valued at the daily salary.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim antiguedad As Integer
                ' The completed years, + 1. Hired in December with the period ending the
                ' next January gives 1.
                antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim AGUI As Double
                ' Seniority is compared as a quoted literal. When no row matches, AGUI stays 0 and
                ' PROAG is written as 0.
                Dim rows() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
                If rows.Length > 0 Then
                    Dim AG As Integer = rows(0)("dias_aguinaldo") 'Aguinaldo salario - ene - almacen
                    Dim aguinaldo As Double
                    ' AG / 365 is floating division even though AG is Integer. For example, 15
                    ' days with DNOM 15 and DPEND 0 give 0.6164 days, and a daily salary of 200
                    ' turns that into 123.29.
                    aguinaldo = (AG / 365) * (.Item("DNOM").Total + .Item("DPEND").Total)
                    AGUI = aguinaldo * mTRABAJADOR.SueldoDiario

                End If
                .Item("PROAG").Total = AGUI
            End With
        Catch exc As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same lookup and formula as c_PROAG_PROVISION_AGUINALDO_ but writes the result to
    ''' AGUI, so the two entries match for the same inputs.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim AGUI As Double
                Dim antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim rows() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
                If rows.Length > 0 Then
                    Dim AG As Integer = rows(0)("dias_aguinaldo") 'Aguinaldo salario - ene - almacen
                    Dim aguinaldo As Double = (AG / 365) * (.Item("DNOM").Total + .Item("DPEND").Total)
                    AGUI = aguinaldo * mTRABAJADOR.SueldoDiario

                End If
                .Item("AGUI").Total = AGUI
            End With
        Catch Exc As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & Exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prorates the dias_vacaciones of the matching row by DNOM plus DPEND over 365 and values it
    ''' at the daily salary. For example, 12 days and 15 paid days give 0.4932 days. With no
    ''' matching row, PVAC is set to 0.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim VACACIONES As Double
                Dim antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim rows() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
                If rows.Length > 0 Then
                    Dim DV As Integer = rows(0)("dias_vacaciones")   'DiasVacaciones
                    Dim VAC As Double = (DV / 365) * (.Item("DNOM").Total + .Item("DPEND").Total)
                    VACACIONES = VAC * mTRABAJADOR.SueldoDiario

                End If
                .Item("PVAC").Total = VACACIONES
            End With
        Catch Exc As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & Exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the PVAC amount scaled by porcentaje_prima. For example, a 0.4932-day share, a daily
    ''' salary of 200 and 25% give 24.66.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim VACACIONES As Double
                Dim antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim rows() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
                If rows.Length > 0 Then
                    Dim DV As Integer = rows(0)("dias_vacaciones")   'DiasVacaciones
                    Dim PORCENTAJE As Double = rows(0)("porcentaje_prima") 'Porcentaje Valor Acumulado Vacaciones
                    VACACIONES = (DV / 365) * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (PORCENTAJE / 100)
                End If
                .Item("PROPV").Total = VACACIONES
            End With
        Catch Exc As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & Exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 2% of the integrated salary over the period days less DAUS. For example, 300 * 14 *
    ''' 0.02 = 84.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim SUBSIDIO As Double
                Dim dna As Integer = .Item("DAUS").Total
                SUBSIDIO = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - dna) * 0.02
                .Item("SAR").Total = SUBSIDIO
            End With
        Catch Exc As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & Exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Resets PERC to 0 before summing, so repeated runs do not accumulate. Only concepts whose
    ''' trimmed TipoConcepto is "P" and whose Totaliza is set are added.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS.Item("PERC").Total = 0
            Dim concepto As CLS_CONCEPTO
            For Each concepto In mCONCEPTOS
                If concepto.TipoConcepto.Trim = "P" And concepto.Totaliza Then
                    mCONCEPTOS.Item("PERC").Total += concepto.Total
                End If
            Next
        Catch Exc As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & Exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same reset-then-sum rule as PERC, for concepts whose trimmed TipoConcepto is
    ''' "D".
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS.Item("DEDU").Total = 0
            Dim concepto As CLS_CONCEPTO
            For Each concepto In mCONCEPTOS
                If concepto.TipoConcepto.Trim = "D" And concepto.Totaliza Then
                    mCONCEPTOS.Item("DEDU").Total += concepto.Total
                End If
            Next
        Catch Exc As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & Exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Needs PERC and DEDU computed first, and routes the net to CHEQ or TOTA depending on the
    ''' worker's payment type.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim NETO As Double = .Item("PERC").Total - .Item("DEDU").Total
                ' The comparison ignores case and surrounding spaces. A payment type other than
                ' TARJETA, CHEQUE or EFECTIVO leaves both CHEQ and TOTA unchanged.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = NETO
                    .Item("TOTA").Total = 0.0
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = NETO
                    .Item("CHEQ").Total = 0.0
                End If
            End With
        Catch Exc As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & Exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like c_CHEQ_NOMINA_ELECTRONICA_, but when there are deductions it also records a
    ''' sobregiro through CLS_CONCEPTO and sets SGIRO.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR

                    With mPERIODO

                        Dim NETO As Double = mCONCEPTOS.Item("PERC").Total - mCONCEPTOS.Item("DEDU").Total
                        Dim SGIRO As Double
                        ' When DEDU is 0, neither CreaSobreGiro nor the SGIRO assignment runs, so
                        ' SGIRO keeps its previous value.
                        If mCONCEPTOS.Item("DEDU").Total <> 0 Then
                            ' Inside the innermost With, .SecuenciaActual and .Clave refer to
                            ' mPERIODO, while the worker's key is read explicitly from
                            ' mTRABAJADOR.
                            CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, .SecuenciaActual, NETO, .Clave.Trim)
                            If NETO < 0 Then
                                ' SGIRO holds the size of a negative net. For example, NETO -150
                                ' gives SGIRO 150, while CHEQ or TOTA still receives -150.
                                SGIRO = NETO * -1
                                mCONCEPTOS.Item("SGIRO").Total = SGIRO                 '----------------------------> SGIRO
                            Else
                                mCONCEPTOS.Item("SGIRO").Total = 0.0                 '----------------------------> SGIRO
                            End If
                        End If

                        If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                            mCONCEPTOS.Item("CHEQ").Total = NETO
                            mCONCEPTOS.Item("TOTA").Total = 0.0
                        ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                            mCONCEPTOS.Item("TOTA").Total = NETO
                            mCONCEPTOS.Item("CHEQ").Total = 0.0
                        End If
                    End With
                End With
            End With
        Catch Exc As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & Exc.Message)
        End Try
    End Function

End Class
