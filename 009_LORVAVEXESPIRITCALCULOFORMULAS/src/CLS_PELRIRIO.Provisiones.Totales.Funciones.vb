' Computes employer provisions (IMSS, INFONAVIT, SAR, year-end bonus, vacations, vacation premium)
' and payroll totals (payroll tax, perceptions, deductions, net pay) for one worker and one
' period. Each routine reads day counts and amounts from named entries of the concept collection
' (DAUS, DINCAP, DNOM, SEPD, DPEND), rates from the global tables and gPARAMS02, and salary fields
' from the worker. Results go into the Total of target concepts, not into a return value. Call
' order matters: c_CHEQ reads PERC and DEDU, so c_PERC and c_DEDU must run first, and the
' provisions expect the day-count concepts to be filled already. Each routine catches its own
' exception and shows a message box, leaving any totals it had not yet written as they were.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_PELRIRIO
    Implements I_FORMULARIO

#Region "PROVISION_IMSS"
    ''' <summary>
    ''' Builds the IMSS employer provision from eight components: fixed fee, excess over three UMS,
    ''' cash benefits, pensioners' medical, work risk, disability and life, day care, and
    ''' severance/old age. PROIV and PROCV are stored on their own and are also part of the PIMSP
    ''' sum.
    ''' </summary>
    Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim dbTABLAcotNew As System.Data.DataRow()
        Dim dbTABLAcot As System.Data.DataRow

        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            ' UMA_Diario y UMA_Anual no se ha definido de que tabla lo estare tomandp
            Dim UMS As Double = IIf(Conceptos.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            'Salario  minimo en base anual comparado con la uma o el salario mini admitido 
            Dim vUMSAnual As Double = UMS * 25
            ' Threshold for the excess-fee component. With UMS 100 the limit is 300, so an
            ' integrated salary of 450 is charged only on the 150 above it.
            Dim dbSBC_LimitesIMSS As Double = UMS * 3

            Dim lSF_Factor As Integer
            Dim lcfp_CuotaFijaPatronal As Double = 0
            Dim lcpp_ExcedentePatronal As Double = 0
            Dim lpdp_PrestaDineroPatro As Double = 0
            Dim lcrpp_GastoMedicPensPat As Double = 0
            Dim lirt_RiesgoTrabajo As Double = 0
            Dim livp_InvalidezVida As Double = 0
            Dim lg_Guarderias As Double = 0
            Dim livst_invalidez As Double = 0
            Dim lret_Retiro As Double = 0
            Dim lcvp_Cesantia As Double = 0
            Dim lAPINF As Double = 0


            Dim ldias_periodoIncapacitado As Integer
            Dim ldiasIncapacitado As Integer
            Dim ldiasTrabajados As Integer
            Dim ldiaMes_Sel As Integer

            ' PARA SABER SI ES QUINCENA 1 O 2
            lSF_Factor = IIf(Mid(Periodo.Categoria, 1, 1) = "S", 1, 0)

            ' PARA SABER DIAS TRABAJADOS
            ldiaMes_Sel = DateTime.DaysInMonth(Year(Periodo.FechaInicial), Month(Periodo.FechaInicial))


            ldias_periodoIncapacitado = 0


            Dim dbTABLAcotNew_ As System.Data.DataRow()

            ' Takes the rate row with the latest FECHA up to the period's final date.
            ' With no row, every rate below stays 0.
            dbTABLAcotNew_ = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")

            If dbTABLAcotNew_.Length > 0 Then

                dbTABLAcot = dbTABLAcotNew_(0)

                '2. ASIGNACION DE DEMAS VARIABLES DEL PERIODO
                'Cuota Fija Patronal
                lcfp_CuotaFijaPatronal = dbTABLAcot.Item("cfp")
                'Excedente Patronal
                lcpp_ExcedentePatronal = dbTABLAcot.Item("cpp")
                'Prestaciones en Dinero Patronal 
                lpdp_PrestaDineroPatro = dbTABLAcot.Item("pdp")
                'Gastos Medicos de Pensionados Patronal
                lcrpp_GastoMedicPensPat = dbTABLAcot.Item("crpp")
                'InvalidezVida
                livp_InvalidezVida = dbTABLAcot.Item("ivp")
                lg_Guarderias = dbTABLAcot.Item("guard")
                livst_invalidez = dbTABLAcot.Item("ivst")
                ' Unlike the columns above it, retiro, cvp and APINF may be null in the rate table
                ' and then count as 0. A null in any earlier column fails the assignment and lands
                ' in the Catch.
                lret_Retiro = IIf(Not IsDBNull(dbTABLAcot.Item("retiro")), dbTABLAcot.Item("retiro"), 0)
                lcvp_Cesantia = IIf(Not IsDBNull(dbTABLAcot.Item("cvp")), dbTABLAcot.Item("cvp"), 0)
                lAPINF = IIf(Not IsDBNull(dbTABLAcot.Item("APINF")), dbTABLAcot.Item("APINF"), 0)
            End If


            ' PARA SABER LOS DIAS DEL RECIBO

            ldiasIncapacitado = Conceptos.Item("DAUS").Total - Conceptos.Item("DINCAP").Total
            ' DINCAP is the count subtracted by the first four components. DAUS minus DINCAP is
            ' the rest, so the sum ldiasTrabajados + ldiasIncapacitado used from work risk onward
            ' equals DAUS. Example: DAUS 3 and DINCAP 1 give 2 and 1, and the later components
            ' subtract 3.
            ldiasTrabajados = Conceptos.Item("DINCAP").Total

            ' RIESGO DE TRABAJO
            dbTABLAcotNew = MOD_TABLAS.gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            ' The work-risk rate comes from the first employer-registration row for this worker's
            ' key. With no row the rate is 0, so dProv_RiesgoTrabajo is 0.
            If dbTABLAcotNew.Length > 0 Then
                dbTABLAcot = dbTABLAcotNew(0)
                lirt_RiesgoTrabajo = dbTABLAcot.Item("RIESGO_TRABAJO")
            Else
                lirt_RiesgoTrabajo = 0
            End If

            ' Days are period days, plus one when the category starts with "S", minus DINCAP.
            ' Example: Dias 15, category "Q", DINCAP 1 gives 14 days, and with UMS 100 and cfp
            ' 20.4 the fee is 100 * 14 * 0.204 = 285.6.
            Dim dProv_CuotaFijaPatronal As Double = UMS * (mPERIODO.Dias + lSF_Factor + ldias_periodoIncapacitado - ldiasTrabajados) * (lcfp_CuotaFijaPatronal / 100)

            Dim dProv_ExcedentePatronal As Double
            ' The comparison is strict, so a salary exactly at three UMS adds no excess.
            If mTRABAJADOR.SueldoIntegrado > dbSBC_LimitesIMSS Then
                dProv_ExcedentePatronal = (mTRABAJADOR.SueldoIntegrado - dbSBC_LimitesIMSS) * (mPERIODO.Dias + lSF_Factor + ldias_periodoIncapacitado - ldiasTrabajados) * (lcpp_ExcedentePatronal / 100)
            Else
                dProv_ExcedentePatronal = 0
            End If
            ' Uses the same day count as the fixed fee, but the integrated salary is the base
            ' instead of the UMS.
            Dim dProv_PrestaDineroPatro As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + lSF_Factor + ldias_periodoIncapacitado - ldiasTrabajados) * (lpdp_PrestaDineroPatro / 100)
            Dim dProv_GastoMedicPensPat As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + lSF_Factor + ldias_periodoIncapacitado - ldiasTrabajados) * (lcrpp_GastoMedicPensPat / 100)
            ' From this component on, the subtraction is all of DAUS rather than DINCAP alone.
            ' Example: Dias 15, DAUS 3, DINCAP 1 gives 12 days here against 14 above.
            Dim dProv_RiesgoTrabajo As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + lSF_Factor + ldias_periodoIncapacitado - (ldiasTrabajados + ldiasIncapacitado)) * (lirt_RiesgoTrabajo / 100)
            Dim dProv_InvalidezVida As Double
            ' At or above 25 UMS (2500 with UMS 100), the base becomes UMS times the ivst factor
            ' from the rate table instead of the salary. Below that, the salary itself is the
            ' base.
            If mTRABAJADOR.SueldoIntegrado >= vUMSAnual Then
                dProv_InvalidezVida = UMS * livst_invalidez * (mPERIODO.Dias + lSF_Factor - (ldiasTrabajados + ldiasIncapacitado)) * (livp_InvalidezVida / 100)
            Else
                dProv_InvalidezVida = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + lSF_Factor + ldias_periodoIncapacitado - (ldiasTrabajados + ldiasIncapacitado)) * (livp_InvalidezVida / 100)
            End If
            ' Day care uses the salary base with the DAUS-reduced day count, and it has no cap
            ' branch.
            Dim dProv_Guarderias As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + lSF_Factor + ldias_periodoIncapacitado - (ldiasTrabajados + ldiasIncapacitado)) * (lg_Guarderias / 100)

            Dim dProv_Cesantia As Double
            ' Uses the same 25-UMS cap and UMS * ivst base as disability and life, but applies the
            ' cvp rate.
            If mTRABAJADOR.SueldoIntegrado >= vUMSAnual Then
                dProv_Cesantia = (UMS * livst_invalidez * (mPERIODO.Dias + lSF_Factor + ldias_periodoIncapacitado - (ldiasTrabajados + ldiasIncapacitado)) * (lcvp_Cesantia / 100))


                Dim vSueldosConceptos = Conceptos.Item("DNOM").Total + Conceptos.Item("SEPD").Total + Conceptos.Item("DPEND").Total * (lAPINF / 100)

            Else
                dProv_Cesantia = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + lSF_Factor + ldias_periodoIncapacitado - (ldiasTrabajados + ldiasIncapacitado)) * (lcvp_Cesantia / 100))


                Dim vSueldosConceptos = mTRABAJADOR.SueldoIntegrado + Conceptos.Item("DNOM").Total + Conceptos.Item("SEPD").Total + Conceptos.Item("DPEND").Total * (lAPINF / 100)

            End If

            ' These two totals are written only after every component is computed. A failure
            ' earlier in the method therefore leaves PROIV, PROCV and PIMSP unchanged.
            Conceptos.Item("PROIV").Total = dProv_InvalidezVida
            Conceptos.Item("PROCV").Total = dProv_Cesantia
            Conceptos.Item("PIMSP").Total = dProv_CuotaFijaPatronal + dProv_ExcedentePatronal + dProv_PrestaDineroPatro + dProv_GastoMedicPensPat + dProv_RiesgoTrabajo + dProv_InvalidezVida + dProv_Guarderias + dProv_Cesantia
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try

    End Function
#End Region
#Region "PROVISION_INFONAVIT"
    ''' <summary>
    ''' Sets the INFONAVIT provision to 5% of integrated salary times the period's payable days,
    ''' with all DAUS days removed.
    ''' </summary>
    Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' The innermost With is the period, so the leading-dot members below
                    ' (.Categoria, .FechaInicial, .IsMesFin, .Dias) are read from mPERIODO. The
                    ' worker and concepts are always named in full.
                    With mPERIODO
                        'PARA SABER SI ES QUINCENA 1 O 2
                        Dim lSF_Factor As Integer = IIf(Mid(.Categoria, 1, 1) = "S", 1, 0)

                        ' PARA SABER DIAS TRABAJADOS
                        Dim ldiaMes_Sel As Integer = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        Dim lBandUltimoDiaMes As Integer = 0
                        ' Adds one extra day only when all five hold: a 31-day month, a category
                        ' starting with "Q", a month-end period, a worker type starting with "C",
                        ' and PagoConfianza set. Because this uses And rather than AndAlso, every
                        ' operand is evaluated even after one is false.
                        If ldiaMes_Sel = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                            lBandUltimoDiaMes = 1
                        End If

                        Dim lDiasIncapacitados As Integer = mCONCEPTOS.Item("DAUS").Total
                        ' Example: salary 500, Dias 15, category "Q", extra day 1, DAUS 2 gives
                        ' 500 * 14 * 0.05 = 350.
                        mCONCEPTOS.Item("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (.Dias + lSF_Factor + lBandUltimoDiaMes - lDiasIncapacitados) * 0.05

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region "PROVISION DE AGUINALDO"
    ''' <summary>
    ''' Accrues the year-end bonus as bonus days per year prorated over the days paid in the period,
    ''' valued at the daily salary.
    ''' </summary>
    Function c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO

            'PARA SABER SI ES QUINCENA 1 O 2
            Dim SF_Factor As Integer = IIf(Mid(Periodo.Categoria, 1, 1) = "S", 1, 0)

            Dim ldiaMes_Sel As Integer = DateTime.DaysInMonth(Year(Periodo.FechaInicial), Month(Periodo.FechaInicial))
            Dim lBandUltimoDiaMes As Integer = 0
            If ldiaMes_Sel = 31 And Mid(Periodo.Categoria, 1, 1) = "Q" And Periodo.IsMesFin And Mid(Trabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                lBandUltimoDiaMes = 1
            End If

            Dim dias_aguinaldo As Double

            ' Seniority counts completed years of service up to the period end, plus one. A
            ' worker hired on Dec 31 has seniority 1 until the next Dec 31.
            Dim antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso,
                                                 mPERIODO.FechaFinal) + 1

            Dim dbTIPOSINTEGRACIONNew As System.Data.DataRow()
            Dim dbTIPOSINTEGRACION As System.Data.DataRow

            ' Looks up the row matching the worker type and the computed seniority, with seniority
            ' compared as quoted text. With no match dias_aguinaldo keeps its default 0.
            dbTIPOSINTEGRACIONNew = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If dbTIPOSINTEGRACIONNew.Length > 0 Then
                dbTIPOSINTEGRACION = dbTIPOSINTEGRACIONNew(0)

                ' CInt rounds the table's day count. Example: 15 bonus days, DNOM 15, SEPD 0,
                ' DPEND 0, no extra day, daily salary 300 gives 15 / 365 * 15 * 300 ≈ 184.93.
                dias_aguinaldo = CInt(dbTIPOSINTEGRACION.Item("dias_aguinaldo")) / 365 * (Conceptos.Item("DNOM").Total + Conceptos.Item("SEPD").Total + Conceptos.Item("DPEND").Total + lBandUltimoDiaMes) * mTRABAJADOR.SueldoDiario

            End If

            ' Written even when no table row matched, so AGUI becomes 0 rather than keeping an
            ' earlier value.
            Conceptos.Item("AGUI").Total = dias_aguinaldo

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PROVISION DE VACACIONES"
    ''' <summary>
    ''' Works like the bonus provision, but takes the dias_vacaciones column and writes PVAC. It
    ''' includes the same month-end extra day in the paid-day sum.
    ''' </summary>
    Function c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO

            'PARA SABER SI ES QUINCENA 1 O 2
            Dim SF_Factor As Integer = IIf(Mid(Periodo.Categoria, 1, 1) = "S", 1, 0)

            Dim ldiaMes_Sel As Integer = DateTime.DaysInMonth(Year(Periodo.FechaInicial), Month(Periodo.FechaInicial))
            Dim lBandUltimoDiaMes As Integer = 0
            If ldiaMes_Sel = 31 And Mid(Periodo.Categoria, 1, 1) = "Q" And Periodo.IsMesFin And Mid(Trabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                lBandUltimoDiaMes = 1
            End If

            Dim dias_vacaciones As Double

            Dim antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso,
                                                 mPERIODO.FechaFinal) + 1

            Dim dbTIPOSINTEGRACIONNew As System.Data.DataRow()
            Dim dbTIPOSINTEGRACION As System.Data.DataRow

            ' Uses the same lookup key as the bonus provision, so a missing row for a type and
            ' seniority zeroes both AGUI and PVAC.
            dbTIPOSINTEGRACIONNew = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If dbTIPOSINTEGRACIONNew.Length > 0 Then
                dbTIPOSINTEGRACION = dbTIPOSINTEGRACIONNew(0)

                dias_vacaciones = CInt(dbTIPOSINTEGRACION.Item("dias_vacaciones")) / 365 * (Conceptos.Item("DNOM").Total + Conceptos.Item("SEPD").Total + Conceptos.Item("DPEND").Total + lBandUltimoDiaMes) * mTRABAJADOR.SueldoDiario

            End If

            ' Set to 0 when no table row matched.
            Conceptos.Item("PVAC").Total = dias_vacaciones

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PROVISION DE SAR"
    ''' <summary>
    ''' Sets the SAR provision to 2% of integrated salary times period days plus the month-end extra
    ''' day, minus DAUS. Unlike INFONAVIT, there is no extra day for "S" categories.
    ''' </summary>
    Function c_SAR_PROVISION_SAR_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                With mTRABAJADOR
                    With mPERIODO
                        Dim ldiaMes_Sel As Integer = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        Dim lBandUltimoDiaMes As Integer = 0
                        If ldiaMes_Sel = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                            lBandUltimoDiaMes = 1
                        End If

                        Dim lDiasIncapacitados As Integer = mCONCEPTOS.Item("DAUS").Total

                        ' Example: salary 500, Dias 15, extra day 0, DAUS 0 gives 500 * 15 * 0.02
                        ' = 150.
                        Dim SAR As Double = mTRABAJADOR.SueldoIntegrado * (.Dias + lBandUltimoDiaMes - lDiasIncapacitados) * 0.02

                        mCONCEPTOS.Item("SAR").Total = SAR
                    End With
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region "PROVICION PRIMA VACACIONAL"
    ''' <summary>
    ''' Computes the vacation premium as vacation days prorated over days paid, times the daily
    ''' salary, times the row's premium percentage.
    ''' </summary>
    Function c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO

            'PARA SABER SI ES QUINCENA 1 O 2
            Dim SF_Factor As Integer = IIf(Mid(Periodo.Categoria, 1, 1) = "S", 1, 0)

            Dim antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso,
                                                 mPERIODO.FechaFinal) + 1


            Dim prima_vacacional As Double

            Dim dbTIPOSINTEGRACIONNew As System.Data.DataRow()
            Dim dbTIPOSINTEGRACION As System.Data.DataRow

            ' Uses the same row lookup as the bonus and vacation provisions, keyed by worker type
            ' and seniority.
            dbTIPOSINTEGRACIONNew = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If dbTIPOSINTEGRACIONNew.Length > 0 Then
                dbTIPOSINTEGRACION = dbTIPOSINTEGRACIONNew(0)

                Dim dias_vacaciones As Integer
                Dim porcentaje_prima As Double

                dias_vacaciones = dbTIPOSINTEGRACION.Item("dias_vacaciones")
                porcentaje_prima = dbTIPOSINTEGRACION.Item("porcentaje_prima")

                ' The month-end extra day is not added here, unlike the vacation provision.
                ' Example: 12 days, 15 days paid, daily 300, 25% gives 12 / 365 * 15 * 300 * 0.25
                ' ≈ 36.99.
                prima_vacacional = dias_vacaciones / 365 * (Conceptos.Item("DNOM").Total + Conceptos.Item("SEPD").Total + Conceptos.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (porcentaje_prima / 100)

            End If

            ' Set to 0 when no table row matched.
            Conceptos.Item("PROPV").Total = prima_vacacional

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "CALCULAR EL 2% SOBRE LA NOMINA"
    ''' <summary>
    ''' Accumulates the payroll-tax base and amount over listed perception concepts. It also builds
    ''' a separate base from the ConceptosIETU list.
    ''' </summary>
    Function c_DOS_POR_CIENTO_SN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lx_conceptos As String
            Dim mCONCEPTO As CLS_CONCEPTO

            ' Reset first so that each call rebuilds the three totals instead of adding to earlier
            ' results.
            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0

            For Each mCONCEPTO In mCONCEPTOS
                ' The commas around the key let "P1" match the list entry "P1," without matching
                ' "P10," or "AP1,". InStr's nonzero position counts as True.
                lx_conceptos = mCONCEPTO.Clave.Trim & ","

                ' A concept counts toward the payroll-tax figures only when all four hold: its key
                ' is in the list, its type is "P", its total is nonzero, and Totaliza is set.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & lx_conceptos) And mCONCEPTO.TipoConcepto.Trim = "P" And Not mCONCEPTO.Total = 0 And
                       mCONCEPTO.Totaliza Then
                    ' The parameter is applied as a plain multiplier, not divided by 100 as the
                    ' IMSS rates are. So 0.02 yields 2%.
                    mCONCEPTOS.Item("2%SN").Total += mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS.Item("B2%N").Total += mCONCEPTO.Total
                End If

                ' The BIETU sum tests list membership only; type, zero totals and Totaliza are not
                ' checked.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & lx_conceptos) Then
                    mCONCEPTOS.Item("BIETU").Total += mCONCEPTO.Total
                End If

            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "CALCULAR PERCEPCIONES"
    'CALCULAR PERCEPCIONES
    Function c_PERC_PERCEPCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Sums perceptions into PERC. It also collects the perceptions of class AJUSTE into NOGR.
        ' Both totals are reset first.
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                ' Only perceptions flagged Totaliza reach PERC.
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS.Item("PERC").Total += mCONCEPTO.Total
                End If

                ' NOGR ignores Totaliza, so an AJUSTE perception excluded from PERC still adds
                ' here.
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS.Item("NOGR").Total += mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "CALCULAR DEDUCCIONES"
    'CALCULAR DEDUCCIONES
    Function c_DEDU_DEDUCCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Sums every type-"D" concept flagged Totaliza into DEDU, after resetting it to 0.
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTOS.Item("DEDU").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS.Item("DEDU").Total += mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "CALCULAR CHEQUE"
    Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                With mTRABAJADOR

                    ' The innermost With is the period, so .SecuenciaActual and .Clave in the
                    ' CreaSobreGiro call are period members.
                    With mPERIODO


                        ' Net pay is PERC minus DEDU, so both must be current before this runs.
                        ' Example: PERC 1000 and DEDU 1200 give -200.
                        Dim lSaldoTotal As Double = (mCONCEPTOS.Item("PERC").Total - mCONCEPTOS.Item("DEDU").Total)

                        ' The overdraft record and the SGIRO total are updated only when
                        ' deductions are nonzero. Otherwise SGIRO keeps whatever value it had.
                        If mCONCEPTOS.Item("DEDU").Total <> 0 Then
                            CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, .SecuenciaActual, lSaldoTotal, .Clave.Trim)

                            ' A negative balance is stored as a positive overdraft: -200 becomes
                            ' SGIRO 200.
                            If lSaldoTotal < 0 Then
                                Dim vSobreGiro As Double = lSaldoTotal * -1
                                mCONCEPTOS.Item("SGIRO").Total = vSobreGiro
                            Else
                                mCONCEPTOS.Item("SGIRO").Total = 0
                            End If
                        End If

                        ' A captured SGIRO replaces the computed overdraft with its first captured
                        ' value.
                        If mCONCEPTOS.Item("SGIRO").Capturado Then
                            mCONCEPTOS.Item("SGIRO").Total = mCONCEPTOS.Item("SGIRO").Cap1
                        End If

                        mCONCEPTOS.Item("CHEQ").Total = 0

                        mCONCEPTOS.Item("TOTA").Total = 0

                        mCONCEPTOS.Item("TARJ").Total = 0

                        ' Payment type is matched case-insensitively after trimming, and the
                        ' balance goes to exactly one of TARJ, CHEQ or TOTA, including a negative
                        ' balance. Any other payment type leaves all three at 0.
                        If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                            mCONCEPTOS.Item("TARJ").Total = lSaldoTotal
                        ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                            mCONCEPTOS.Item("CHEQ").Total = lSaldoTotal
                        ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                            mCONCEPTOS.Item("TOTA").Total = lSaldoTotal
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Clears the three payment totals and leaves every other concept untouched.
    ''' </summary>
    Function c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS.Item("CHEQ").Total = 0

            mCONCEPTOS.Item("TOTA").Total = 0

            mCONCEPTOS.Item("TARJ").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function
#End Region

#Region "REGLAMENTO PARA EL ISPT"
    ''' <summary>
    ''' Adds the taxable part (Total minus Exento) of a concept to PGR1, PGR2 or PGR3 for regulation
    ''' codes 80, 86 and 79. Other codes add nothing. Because this accumulates and never resets, the
    ''' caller must zero the three totals before a run.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(mCONCEPTO As CLS_CONCEPTO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 86
                    mCONCEPTOS.Item("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 79
                    mCONCEPTOS.Item("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

#End Region

#Region "Rutina Para Procesar los conceptos Manuales que no se procesaron con la Tabla de Percepciones"

    'Rutina para Capturar los movimientos de los conceptos que no 
    'fueron procesados en la tabla de percepciones

    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try

            Dim mCONCEPTO As CLS_CONCEPTO

            ' Only perceptions whose Total is still 0 are touched, so values already set by the
            ' perception table are kept. The type test uppercases, so "p" also qualifies.
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0 Then
                    ' A captured concept takes the first nonzero of Cap1, Cap2 and Cap3, or 0 when
                    ' all three are zero. An uncaptured concept keeps Total 0.
                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    End If
                    ' Exento is cleared and Gravado recomputed for every zero-total perception,
                    ' captured or not.
                    mCONCEPTO.Exento = 0
                    ' ClaseCon is compared untrimmed, unlike the trimmed comparison in c_PERC, so
                    ' a padded value counts as not NORMAL and Gravado becomes 0.
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

#End Region

End Class
