' Computes one worker's payroll concepts: day counts (seventh day, absences, special leave, rest
' and incapacity days), employer provisions (IMSS, INFONAVIT, bonus, vacations, vacation premium,
' SAR), and the totals of perceptions, deductions and net pay. Every method reads and writes the
' Total of concepts in the shared collection by code, so call order matters: the absence and
' incapacity methods fill DAUS and DINCAP, c_SEPD_SeptimoDia may rewrite DAUS, the provisions read
' those values, and net pay reads PERC and DEDU. Rates come from the global tables dbPORCIMSS,
' gdtREgPATRONALES and dbTIPOSINTEGRACION and from gPARAMS02. Each method catches its own errors
' and shows them in a message box, so concepts written before the failure keep their new values.
Imports System.Windows.Forms
Imports MinetraCore
Imports MinetraLogic
Imports Procnasa

Partial Public Class CLS_RESIDENCIAL
    Implements I_FORMULARIO

#Region "OPERACIONES"



    ''' <summary>
    ''' Sets the seventh-day concept as a sixth of the worked days, then either scales the day
    ''' concepts and rebuilds DAUS, or forces DAUS to 7. DAUS must already be filled when this runs,
    ''' and any method that reads DAUS afterwards sees the value written here.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                Dim spd

                '#IN20210521
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' DNOM 6 gives 1 rest day and DNOM 3 gives 0.5. The result is not rounded.
                    spd = .Item("DNOM").Total / 6
                Else
                    spd = .Item("DVIG").Total / 6
                End If
                '#FN20210521

                .Item("SEPD").Cap1 = .Item("DNOM").Total / 6
                ' SEPD.Total comes from DNOM when PagoVigencia is "NO" and from DVIG otherwise,
                ' while Cap1 keeps the DNOM share. Example: DVIG 6 gives 1 rest day.
                .Item("SEPD").Total = spd


                ' VB's And evaluates both sides. Scaling happens only when PagoVigencia is exactly
                ' "NO" and the DAUS read here is below 7. Otherwise DAUS is overwritten with 7 and
                ' the day concepts keep their values.
                If gPARAMS02.PagoVigencia = "NO" And .Item("DAUS").Total < 7 Then
                    ' Each concept of at least 1 is multiplied by 1.1666, and anything below 1
                    ' becomes 0. For example, 3 days becomes 3.4998 and 0.5 days becomes 0.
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

                    ' DAUS is rebuilt from the scaled F, M, T, O, P, R and S day concepts plus the
                    ' unscaled DINCAP. DIASC, DDESC, DIASX and DVAC are scaled above but are not
                    ' part of this sum.
                    .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                Else
                    .Item("DAUS").Total = 7
                End If

            End With
        Catch ex As Exception
            ' The error text includes the trimmed worker key. The key is read from the local copy
            ' assigned at the top of the Try block.
            MessageBox.Show("c_SEPD_SeptimoDia (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

#Region "Provisiones"

    ''' <summary>
    ''' The captured value wins when Cap1 is nonzero or the Capturado flag is set. With the flag set
    ''' and Cap1 equal to 0, DAUS becomes 0 instead of falling back to the worker's own absence
    ''' days.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TRABAJADOR = mTRABAJADOR

            With mCONCEPTOS
                If .Item("DAUS").Cap1 <> 0 Or .Item("DAUS").Capturado Then
                    .Item("DAUS").Total = .Item("DAUS").Cap1
                Else
                    .Item("DAUS").Total = TRABAJADOR.DiasAusentismo
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the worker's absence rows of type 'PE' whose date falls inside the period, both
    ''' bounds inclusive, and stores the count in DPE. The period dates are shown in a message box
    ''' before and after counting.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                Dim mPERIODO_ As CLS_PERIODO = mPERIODO
                Dim Ausentismos As DataTable
                MessageBox.Show("FechaInicial : " & mPERIODO_.FechaInicial & "   FechaFinal : " & mPERIODO_.FechaFinal)
                Ausentismos = TRABAJADOR.GetAusentismos

                Dim ausenc As Integer
                Dim filter As String
                ' If the worker has no absence table, ausenc keeps its Integer default of 0, so
                ' DPE is set to 0.
                If Ausentismos IsNot Nothing Then
                    ' DataTable filter expressions take dates between # signs in month/day/year
                    ' order, so both period dates are formatted that way.
                    filter = "(fecha_ausentismo>=#" & Format(mPERIODO_.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPERIODO_.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                    ' The count is the number of matching rows, so two 'PE' rows on the same date
                    ' count as 2 days.
                    ausenc = Ausentismos.Select(filter).Length
                End If

                MessageBox.Show("FechaInicial : " & mPERIODO_.FechaInicial & "   FechaFinal : " & mPERIODO_.FechaFinal & "  total: " & ausenc)
                .Item("DPE").Total = ausenc
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' Rest days are copied straight from the worker, with no captured override. If
            ' c_SEPD_SeptimoDia runs later, it may scale this value.
            mCONCEPTOS.Item("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Same override rule as DAUS: a nonzero Cap1 or the Capturado flag makes the
                ' captured value the total, even when it is zero.
                If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Provisiones"

    ''' <summary>
    ''' Computes the employer IMSS provision. It takes the most recent rate row from dbPORCIMSS and
    ''' the worker's work-risk rate from the employer registry table, multiplies each rate by a
    ''' salary base and a day count, and stores the parts in PROIV, PROCV and PIMSP.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'SE NECESITA: mPERIODO.Dias
            'SE NECESITA: DAUS
            'SE NECESITA: DINCAP
            'Porcentajes del IMSS de la Fecha
            '--------------------------

            Dim mPERIODO_ = mPERIODO
            With mCONCEPTOS

                Dim SMDF As Double
                Dim TOPE_SMDF_25 As Double
                Dim TOPE_SMDF_3 As Double
                SMDF = gPARAMS02.SalarioMinimoDf
                ' With a minimum wage of 100, the two caps are 2500 and 300 per day.
                TOPE_SMDF_25 = SMDF * 25
                TOPE_SMDF_3 = SMDF * 3
                Dim Cuotas() As System.Data.DataRow
                Dim cuota As System.Data.DataRow

                Dim CFP As Double
                Dim CPP As Double
                Dim PDP As Double
                Dim CRPP As Double
                Dim RIESGO_DE_TRABAJO As Double
                Dim IV As Double
                Dim GUARDERIAS As Double
                Dim IVST As Double
                Dim RETIRO As Double
                Dim CVP As Double
                Dim APINF As Double

                ' The filter keeps rate rows dated up to now, and the descending sort puts the
                ' newest first. With no rows, every rate stays 0 and every component comes out 0.
                Cuotas = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")

                If Cuotas.Length > 0 Then
                    cuota = Cuotas(0)
                    CFP = cuota("cfp")
                    CPP = cuota("cpp")
                    PDP = cuota("pdp")
                    CRPP = cuota("crpp")
                    IV = cuota("ivp")
                    GUARDERIAS = cuota("guard")
                    IVST = cuota("ivst")
                    ' Only retiro, cvp and APINF default to 0 when null. A null in the other rate
                    ' columns fails the conversion, and the error goes to the catch block.
                    RETIRO = IIf(Not IsDBNull(cuota("retiro")), cuota("retiro"), 0)
                    CVP = IIf(Not IsDBNull(cuota("cvp")), cuota("cvp"), 0)
                    APINF = IIf(Not IsDBNull(cuota("APINF")), cuota("APINF"), 0)

                End If

                'Dias de Ausentismo e Incapacidad
                Dim vDAUS As Integer = .Item("DAUS").Total
                ' Assigning the Double totals to Integer rounds them to the nearest whole number,
                ' with ties to even. For example, DAUS 3.4998 becomes 3 and 2.5 becomes 2.
                Dim vDINCAP As Integer = .Item("DINCAP").Total
                ' Only the first registry row for the worker key is used. A worker with no row
                ' gets a work-risk rate of 0.
                Cuotas = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")

                If Cuotas.Length > 0 Then
                    cuota = Cuotas(0)
                    RIESGO_DE_TRABAJO = cuota("RIESGO_TRABAJO")

                Else
                    RIESGO_DE_TRABAJO = 0
                End If

                Dim vCFP As Double

                Dim vCPP As Double
                Dim vPDP As Double
                Dim vCRPP As Double
                Dim vRIESGO_DE_TRABAJO As Double
                Dim vIV As Double
                Dim vGUARDERIAS As Double
                Dim vIVST As Double
                Dim vRETIRO As Double
                Dim vCVP As Double
                Dim vAPINF As Double

                'cantidad fija en periodo
                vCFP = SMDF * (mPERIODO_.Dias - vDINCAP) * (CFP / 100)

                ' Only the part of the integrated salary above three minimum wages is charged. For
                ' example, salary 400, minimum wage 100, 7 days, no incapacity and rate 1 give
                ' (400-300)*7*0.01 = 7.
                If mTRABAJADOR.SueldoIntegrado > TOPE_SMDF_3 Then
                    vCPP = ((mTRABAJADOR.SueldoIntegrado) - TOPE_SMDF_3) * (mPERIODO_.Dias - vDINCAP) * (CPP / 100)
                Else
                    vCPP = 0
                End If

                ' These two components discount only incapacity days, not absences.
                vPDP = mTRABAJADOR.SueldoIntegrado * (mPERIODO_.Dias - vDINCAP) * (PDP / 100)
                vCRPP = mTRABAJADOR.SueldoIntegrado * (mPERIODO_.Dias - vDINCAP) * (CRPP / 100)
                ' Work risk, IV, day care and CVP discount both incapacity and absence days. For
                ' example, 7 days with DINCAP 1 and DAUS 1 leaves 5 days.
                vRIESGO_DE_TRABAJO = mTRABAJADOR.SueldoIntegrado * (mPERIODO_.Dias - (vDINCAP + vDAUS)) * (RIESGO_DE_TRABAJO / 100)

                ' At or above 25 minimum wages, the salary base becomes the minimum wage times the
                ' IVST rate column instead of the worker's integrated salary. The same switch
                ' applies to CVP and APINF below.
                If mTRABAJADOR.SueldoIntegrado >= TOPE_SMDF_25 Then
                    vIV = SMDF * IVST * (mPERIODO_.Dias - (vDINCAP + vDAUS)) * (IV / 100)
                Else
                    vIV = mTRABAJADOR.SueldoIntegrado * (mPERIODO_.Dias - (vDINCAP + vDAUS)) * (IV / 100)
                End If

                vGUARDERIAS = mTRABAJADOR.SueldoIntegrado * (mPERIODO_.Dias - (vDINCAP + vDAUS)) * (GUARDERIAS / 100)

                If mTRABAJADOR.SueldoIntegrado >= TOPE_SMDF_25 Then
                    vCVP = SMDF * IVST * (mPERIODO_.Dias - (vDINCAP + vDAUS)) * (CVP / 100)
                    ' APINF counts paid days (DNOM plus DPEND) instead of period days minus
                    ' absences.
                    vAPINF = SMDF * IVST * (.Item("DNOM").Total + .Item("DPEND").Total) * (APINF / 100)
                Else
                    vCVP = mTRABAJADOR.SueldoIntegrado * (mPERIODO_.Dias - (vDINCAP + vDAUS)) * (CVP / 100)
                    vAPINF = mTRABAJADOR.SueldoIntegrado * (.Item("DNOM").Total + .Item("DPEND").Total) * (APINF / 100)
                End If

                .Item("PROIV").Total = vIV
                .Item("PROCV").Total = vCVP
                ' PIMSP is the sum of the eight listed components. IV and CVP are also stored on
                ' their own in PROIV and PROCV.
                .Item("PIMSP").Total = vCFP + vCPP + vPDP + vCRPP + vRIESGO_DE_TRABAJO + vIV + vGUARDERIAS + vCVP

            End With
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function


    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                Dim vDAUS As Integer = .Item("DAUS").Total
                ' For example, integrated salary 300, a 7-day period and DAUS 1 give 300*6*0.05 =
                ' 90. DAUS is rounded to Integer first, as in the IMSS provision.
                .Item("PINFP").Total = TRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - vDAUS) * 0.05
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prorates the yearly bonus days for the worker's type and seniority year over 365, then
    ''' multiplies by paid days (DNOM plus DPEND) and the daily salary. When no row matches, PROAG
    ''' is set to 0.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Difinicio variables necesarios para el calculo
            'DNOM
            'DPEND
            'SueldoDiario
            With mCONCEPTOS
                Dim vYear As Integer
                ' Completed years of service plus one. Hired in December with a period ending
                ' the next January gives 0 + 1 = 1.
                vYear = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                Dim afil As Double
                ' The type key is trimmed and the year is compared as a quoted value, so the table
                ' must have exactly one row for each type and year to be found. Only the first
                ' match is used.
                Dim Afili() As System.Data.DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & vYear & "'")
                If Afili.Length > 0 Then
                    ' For example, 15 bonus days, DNOM 7, DPEND 0 and daily salary 200 give
                    ' 15/365*7*200 ≈ 57.53.
                    afil = (CInt(Afili(0).Item("dias_aguinaldo")) / 365) * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If
                .Item("PROAG").Total = afil
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same lookup and formula as c_PROAG_PROVISION_AGUINALDO_ but writes the result to
    ''' AGUI. When no row matches, AGUI is set to 0.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Difinicio variables necesarios para el calculo
            'DNOM
            'DPEND
            'SueldoDiario
            With mCONCEPTOS
                Dim vYear As Integer
                vYear = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                Dim agui As Double
                Dim aguis() As System.Data.DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & vYear & "'")
                If aguis.Length > 0 Then
                    agui = (CInt(aguis(0).Item("dias_aguinaldo")) / 365) * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If
                .Item("AGUI").Total = agui
            End With
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation provision with the same proration as the bonus, using the dias_vacaciones column.
    ''' For example, 12 days, DNOM 7 and salary 200 give 12/365*7*200 ≈ 46.03.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Difinicio variables necesarios para el calculo
            'DNOM
            'DPEND
            'SueldoDiario
            With mCONCEPTOS
                Dim vYear As Integer
                vYear = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                Dim Vacaciones As Double
                Dim Vacs() As System.Data.DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & vYear & "'")
                If Vacs.Length > 0 Then
                    Vacaciones = (CInt(Vacs(0).Item("dias_vacaciones")) / 365) * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If
                .Item("PVAC").Total = Vacaciones
            End With
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation premium: the vacation provision scaled by the row's porcentaje_prima. For example,
    ''' 12 days, 25 percent, DNOM 7 and salary 200 give about 46.03*0.25 ≈ 11.51. When no row
    ''' matches, PROPV is set to 0.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Difinicio variables necesarios para el calculo
            'DNOM
            'DPEND
            'SueldoDiario
            With mCONCEPTOS
                Dim vYear As Integer
                vYear = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                Dim prima As Double
                Dim primitas() As System.Data.DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & vYear & "'")
                If primitas.Length > 0 Then
                    Dim vacas As Integer = CInt(primitas(0).Item("dias_vacaciones"))
                    Dim porcentaje As Double = CDbl(primitas(0).Item("porcentaje_prima"))
                    prima = (vacas / 365) * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (porcentaje / 100)
                End If
                .Item("PROPV").Total = prima
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' c_SAR_PROVISION_SAR_
            'SE NECESITA: mPERIODO.Dias
            'SE NECESITA: DAUS
            'Porcentaje de SAR = 2%

            With mCONCEPTOS
                'mPERIODO.Dias - DAUS
                Dim SAR As Double
                Dim vDAUS As Integer = .Item("DAUS").Total
                ' For example, integrated salary 300, 7 days and DAUS 2 give 300*5*0.02 = 30.
                SAR = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - vDAUS)) * 0.02
                .Item("SAR").Total = SAR
            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums the totals of every concept whose trimmed type is exactly "P" and whose Totaliza flag
    ''' is set. PERC is reset first so that repeated runs do not add onto the previous sum.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' c_PERC_PERCEPCIONES_
            With mCONCEPTOS
                .Item("PERC").Total = 0
                Dim mcncpto As CLS_CONCEPTO
                For Each mcncpto In mCONCEPTOS
                    If mcncpto.TipoConcepto.Trim = "P" And mcncpto.Totaliza Then
                        .Item("PERC").Total += mcncpto.Total
                    End If
                Next

            End With
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same summing rule as perceptions, for concepts of type "D" into DEDU. It must run before
    ''' either net-pay method reads DEDU.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' c_DEDU_DEDUCCIONES_
            With mCONCEPTOS
                .Item("DEDU").Total = 0

                Dim mCncpto As CLS_CONCEPTO
                For Each mCncpto In mCONCEPTOS
                    If mCncpto.TipoConcepto.Trim = "D" And mCncpto.Totaliza Then
                        .Item("DEDU").Total += mCncpto.Total
                    End If
                Next

            End With
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net pay is PERC minus DEDU. TARJETA and CHEQUE (in any case) send it to CHEQ and zero TOTA,
    ''' and EFECTIVO sends it to TOTA and zeroes CHEQ. Any other pay type leaves both concepts as
    ''' they were. A negative net goes through unchanged.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim CH As Double
                CH = .Item("PERC").Total - .Item("DEDU").Total
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = CH
                    .Item("TOTA").Total = 0
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = CH
                    .Item("CHEQ").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Like c_CHEQ_NOMINA_ELECTRONICA_, but when DEDU is nonzero it first records the net amount
    ''' through CreaSobreGiro and sets SGIRO. When DEDU is 0, SGIRO is not touched.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim CH As Double
                CH = .Item("PERC").Total - .Item("DEDU").Total

                If .Item("DEDU").Total <> 0 Then
                    ' Called with the signed net amount, whether it is positive or negative, using
                    ' the period's current sequence and the trimmed worker and period keys.
                    CLS_CONCEPTO.CreaSobreGiro(TRABAJADOR.Clave.Trim, PERIODO.SecuenciaActual, CH, PERIODO.Clave.Trim)
                    If CH < 0 Then
                        'Crear Sobregiro
                        Dim SGCH As Double
                        ' SGIRO holds the shortfall as a positive amount. For example, PERC 1000
                        ' and DEDU 1200 give CH -200 and SGIRO 200, while CHEQ or TOTA still
                        ' receive -200 below.
                        SGCH = CH * -1
                        .Item("SGIRO").Total = SGCH
                    Else
                        .Item("SGIRO").Total = 0
                    End If

                End If

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = CH
                    .Item("TOTA").Total = 0
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = CH
                    .Item("CHEQ").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

#End Region

#End Region

End Class
