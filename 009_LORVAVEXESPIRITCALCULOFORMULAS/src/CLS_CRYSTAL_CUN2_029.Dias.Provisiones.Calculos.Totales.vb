' Computes day counts and employer provisions for one worker in one payroll period. Each function
' reads and writes entries of the concept collection passed in, keyed by short codes such as DVIG,
' DAUS, DINCAP, DNOM or PIMSP. The day counters fill totals that the provision functions read
' afterwards, so DAUS, DINCAP, DNOM and DPEND must already hold this period's values before PIMSP,
' PINFP, SAR, AGUI, PVAC, PROAG and PROPV run, and PERC, which adds up perception totals, belongs
' after them. Shared settings come from gPARAMS02 and rate tables from MOD_TABLAS. Each function
' catches its own exceptions and shows the message in a message box, so a failure ends only that
' function and the run goes on.
Imports ConsoftCore.v5._2._5._2
Imports Procnasa.v5._2._5._2
Imports ConsoftLogic.v5._2._5._2

Partial Public Class CLS_CRYSTAL_CUN2_029
    Implements I_FORMULARIO
    ''' <summary>
    ''' Sets DVIG in one of two ways. If DVIG was captured, Cap1 is used. Otherwise DVIG is the
    ''' worker's DiasTrabajados minus the proportional days in DVAC, DIASC and DPXP. Example: 15
    ''' worked days with DVAC 2 and DIASC 1 gives 12.
    ''' </summary>
    Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'dias vigentes
        Dim cTRABAJADOR As CLS_TRABAJADORc
        Dim cPeriodo As CLS_PERIODO
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim vDiasProporcion, vDiasNoVigentes As Double

        vDiasProporcion = 0
        vDiasNoVigentes = 0

        Try
            cTRABAJADOR = mTRABAJADOR
            cPeriodo = mPERIODO
            cCONCEPTOS = mCONCEPTOS

            ' A captured value is used as it is, so it does not get the clamp at zero that the
            ' calculated value gets.
            If cCONCEPTOS("DVIG").Capturado Then
                'BLOQUE PARA CUANDO SE CAPTURAN DIAS VIGENTES
                cCONCEPTOS("DVIG").Total = cCONCEPTOS("DVIG").Cap1
            Else
                'BLOQUE PARA CALCULO AUTOMATICO DE DIAS VIGENTES
                'OBTENER DIAS DE LOS CONCEPTOS QUE NO APLICAN COMO DIAS VIGENTES
                vDiasProporcion = cCONCEPTOS("DVAC").Total + cCONCEPTOS("DIASC").Total + cCONCEPTOS("DPXP").Total
                ' These absence days matter only in the branch below. With PagoVigencia NO and a
                ' period category starting with Q, if they exceed the worked days, DVIG goes back
                ' to the full worked days instead of the reduced figure.
                vDiasNoVigentes = cCONCEPTOS("DIASF").Total + cCONCEPTOS("DIASO").Total + cCONCEPTOS("DIASP").Total + cCONCEPTOS("DIASR").Total + cCONCEPTOS("DIASS").Total
                'DIAS VIGENTES
                cCONCEPTOS("DVIG").Total = cTRABAJADOR.DiasTrabajados - vDiasProporcion
                If gPARAMS02.PagoVigencia = "NO" Then
                    If Mid(cPeriodo.Categoria, 1, 1) = "Q" And vDiasNoVigentes > cTRABAJADOR.DiasTrabajados Then
                        cCONCEPTOS("DVIG").Total = cTRABAJADOR.DiasTrabajados
                    End If
                End If
                ' Keeps the count from going negative when the proportional days exceed the worked
                ' days. Example: 3 worked days minus 5 proportional days gives 0.
                If cCONCEPTOS("DVIG").Total < 0.0 Then
                    cCONCEPTOS("DVIG").Total = 0.0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & cTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 and Total are always derived from DNOM and DVIG directly, whatever PagoVigencia says.
    ''' Example: DNOM 12 and DVIG 9 give Cap1 2 and Total 1.5.
    ''' </summary>
    Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'SEPTIMO DIA PAGADO
        Dim cTRABAJADOR As CLS_TRABAJADORc
        Dim cPeriodo As CLS_PERIODO
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim vValor As Double

        Try
            cTRABAJADOR = mTRABAJADOR
            cPeriodo = mPERIODO
            cCONCEPTOS = mCONCEPTOS

            If gPARAMS02.PagoVigencia = "NO" Then
                vValor = cCONCEPTOS("DNOM").Total / 6

            Else
                'SI ES VIGENCIA
                vValor = cCONCEPTOS("DVIG").Total / 6
            End If
            cCONCEPTOS("SEPD").Cap1 = cCONCEPTOS("DNOM").Total / 6
            cCONCEPTOS("SEPD").Total = cCONCEPTOS("DVIG").Total / 6

            ' In a seven-day period both SEPD values are zeroed.
            If cPeriodo.Dias = 7 Then
                cCONCEPTOS("SEPD").Cap1 = 0
                cCONCEPTOS("SEPD").Total = 0
            End If
            ' This also writes DAUS. With PagoVigencia NO, DAUS is the sum of eight absence and
            ' incapacity day concepts, DINCAP among them. Otherwise it is fixed at 7. Because
            ' c_DAUS_DiasAusentismos also writes DAUS, whichever of the two runs later decides the
            ' value.
            If gPARAMS02.PagoVigencia = "NO" Then 'SE AGREGO DIASF
                cCONCEPTOS("DAUS").Total = cCONCEPTOS("DIASF").Total + cCONCEPTOS("DINCAP").Total + cCONCEPTOS("DIASM").Total + cCONCEPTOS("DIAST").Total + cCONCEPTOS("DIASO").Total + cCONCEPTOS("DIASP").Total + cCONCEPTOS("DIASR").Total + cCONCEPTOS("DIASS").Total
            Else
                cCONCEPTOS("DAUS").Total = 7
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & cTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'DIAS AUSENTISMO
        Try
            'PREPROCESO('NO APLICA
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' A nonzero Cap1 or the captured flag takes priority. A concept captured as 0
            ' therefore gives 0 and does not fall back to the worker's DiasAusentismo.
            If cCONCEPTOS("DAUS").Cap1 <> 0 Or cCONCEPTOS("DAUS").Capturado = True Then
                cCONCEPTOS("DAUS").Total = cCONCEPTOS("DAUS").Cap1
            Else
                'PROCESO
                cCONCEPTOS("DAUS").Total = cTRABAJADOR.DiasAusentismo
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows, not day lengths: each matching absence row adds exactly one to DPE.
    ''' </summary>
    Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'DIAS PERMISO ESPECIAL
        Try
            'PREPROCESO('NO APLICA
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vPeriodo As CLS_PERIODO = mPERIODO

            'PROCESO
            Dim dt As DataTable
            Dim strFiltro As String
            Dim vCantidad As Int32
            ' Keeps absence rows of type PE whose date falls between the period's start and end,
            ' both ends included. Dates are written as MM/dd/yyyy between # marks, which is the
            ' form DataTable.Select reads as date literals.
            dt = cTRABAJADOR.GetAusentismos
            If Not dt Is Nothing Then
                strFiltro = "(fecha_ausentismo>=#" & Format(vPeriodo.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(vPeriodo.FechaFinal, "MM/dd/yyyy") & "#)" & _
                            " AND (tipo_ausentismo IN ('PE'))"
                vCantidad = dt.Select(strFiltro).Length
            End If
            ' If the worker has no absence table, vCantidad keeps its default of 0, so DPE is 0.
            cCONCEPTOS("DPE").Total = vCantidad
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's DiasDescanso into DDESC. Unlike DAUS and DINCAP, there is no captured
    ''' override.
    ''' </summary>
    Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'DIAS DESCANSO
        Try
            'PREPROCESO('NO APLICA

            'PROCESO
            mCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Dias INCAPACIDAD

        Try
            'PREPROCESO('NO APLICA
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Same rule as DAUS: a nonzero Cap1 or the captured flag wins over the worker's
            ' DiasIncapacidad.
            If cCONCEPTOS("DINCAP").Cap1 <> 0 Or cCONCEPTOS("DINCAP").Capturado = True Then
                cCONCEPTOS("DINCAP").Total = cCONCEPTOS("DINCAP").Cap1
            Else
                'PROCESO
                cCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds eight rate-based components into PIMSP and also stores the PROIV and PROCV components
    ''' separately. Each component is a daily amount times a day count times a percentage rate.
    ''' </summary>
    Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'PROVISION IMMS
        Dim cPeriodo As CLS_PERIODO
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            cPeriodo = mPERIODO
            cCONCEPTOS = mCONCEPTOS

            ' The base daily amount is UMA_Diario when PIMSP's AplicaUma is SI, otherwise
            ' SalarioMinimoDf. Its 3x multiple is the threshold for the excess component and its
            ' 25x multiple is the point where the salary is capped.
            Dim vTopeSalarioIntegrado As Double = IIf(cCONCEPTOS("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim vTopeSalarioIntegrado25_ As Double = vTopeSalarioIntegrado * 25
            Dim vTopeSalarioIntegrado3_ As Double = vTopeSalarioIntegrado * 3

            Dim dias_mes As Integer = System.DateTime.DaysInMonth(Year(cPeriodo.FechaInicial), Month(cPeriodo.FechaInicial))
            Dim dt As DataTable
            Dim rows As DataRow()
            Dim dr As DataRow

            '''''''''''''''''''''''''''''''''''''''''''''
            Dim vCuotaFija As Double
            Dim vExcedente As Double
            Dim vPrestacionesPesos As Double
            Dim vGastosMedicosPen As Double
            Dim vRiesgoTrabajoPatron As Double
            Dim vInvalidez As Double
            Dim vGuarderias As Double
            Dim vCesantiaVejez2 As Double
            Dim vInfonavitDescuento2 As Double

            ' vINCAP stays 0 in this function. Every day count therefore reduces to period days
            ' minus incapacity days, and the later components also subtract absence days.
            Dim vINCAP As Int32 = 0
            '''''''''''''''''''''''''''''''''''''''''''''

            dt = MOD_TABLAS.dbPORCIMSS
            Dim vCFP, vCPP, vPDP, vCRPP, vIVP, vGuarderia, vIVST, vRetiroPatronalAPorta_, vCesantiaVejezPatronalAPortaVariable_, vInfonavitAportacion_ As Double

            ' Takes the newest rate row whose FECHA is not after the current moment; the period
            ' dates play no part. With no row, every rate stays 0, and every component except the
            ' work-risk one, which uses its own table, comes out 0.
            rows = dt.Select("FECHA<='" & Now & "'", "FECHA DESC")
            If rows.Length > 0 Then
                dr = rows(0)
                vCFP = dr("cfp")
                vCPP = dr("cpp")
                vPDP = dr("pdp")
                vCRPP = dr("crpp")
                vIVP = dr("ivp")
                vGuarderia = dr("guard")
                vIVST = dr("ivst")
                'RETIRO PATRONAR APORTACION
                vRetiroPatronalAPorta_ = IIf(IsDBNull(dr("retiro")) = False, dr("retiro"), 0)
                'CESANTIA Y VEJEZ PATRONAL APORTACION VARIABLE
                vCesantiaVejezPatronalAPortaVariable_ = IIf(IsDBNull(dr("cvp")) = False, dr("cvp"), 0)
                'INFONAVIT APORTACION
                vInfonavitAportacion_ = IIf(IsDBNull(dr("APINF")) = False, dr("APINF"), 0)

            End If
            ' vDiasInca plus vDiasAuts adds back up to DAUS. Formulas that subtract both therefore
            ' remove each absence day once, even when DAUS already includes incapacity. Integer
            ' conversion rounds fractional totals.
            Dim vDiasAuts As Integer = cCONCEPTOS("DAUS").Total - cCONCEPTOS("DINCAP").Total
            Dim vDiasInca As Integer = cCONCEPTOS("DINCAP").Total

            dt = MOD_TABLAS.gdtREgPATRONALES
            Dim vRP As Double


            ' The risk rate is looked up by worker key. A worker without a row gets a rate of 0
            ' and therefore no risk component.
            rows = dt.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If rows.Length > 0 Then
                dr = rows(0)
                vRP = dr("RIESGO_TRABAJO")
            Else
                vRP = 0.0
            End If

            'CALCULA LA CUOTA FIJA ---------------------------------------------------------------------------------------------
            vCuotaFija = vTopeSalarioIntegrado * (cPeriodo.Dias + vINCAP - vDiasInca) * (vCFP / 100)

            'GASTOS MEDICOS PENSIONADOS  ----------------------------------------------------------------------------------------
            'OBLIGACION PATRONAL
            'EXCEDENTE
            If mTRABAJADOR.SueldoIntegrado > vTopeSalarioIntegrado3_ Then
                ' Only the part of SueldoIntegrado above three times the base counts. Example:
                ' base 100, salary 450, 15 days and rate 1 gives (450-300)*15*0.01 = 22.5.
                vExcedente = (mTRABAJADOR.SueldoIntegrado - vTopeSalarioIntegrado3_) * (cPeriodo.Dias + vINCAP - vDiasInca) * (vCPP / 100)
            Else
                vExcedente = 0.0
            End If

            'PRESTACIONES EN ESPECIE Y DINERO
            'PRESTACIONES EN ESPECIE
            vPrestacionesPesos = mTRABAJADOR.SueldoIntegrado * (cPeriodo.Dias + vINCAP - vDiasInca) * (vPDP / 100)

            'GASTOS MEDICOS PENSIONADOS
            vGastosMedicosPen = mTRABAJADOR.SueldoIntegrado * (cPeriodo.Dias + vINCAP - vDiasInca) * (vCRPP / 100)

            'RIESGO DE TRABAJO(PATRONAL) -------------------------------------------------------------------------------------
            vRiesgoTrabajoPatron = mTRABAJADOR.SueldoIntegrado * (cPeriodo.Dias + vINCAP - (vDiasInca + vDiasAuts)) * (vRP / 100)

            'INVALIDEZ Y VIDA --------------------------------------------------------------------------------------------------
            If mTRABAJADOR.SueldoIntegrado >= vTopeSalarioIntegrado25_ Then
                ' At or above 25 times the base, the salary is replaced by the base times vIVST.
                ' The same cap is applied to the CVP component below.
                vInvalidez = vTopeSalarioIntegrado * vIVST * (cPeriodo.Dias - (vDiasInca + vDiasAuts)) * (vIVP / 100)
            Else
                vInvalidez = mTRABAJADOR.SueldoIntegrado * (cPeriodo.Dias + vINCAP - (vDiasInca + vDiasAuts)) * (vIVP / 100)
            End If

            'GUARDERIA ---------------------------------------------------------------------------------------------------------
            vGuarderias = mTRABAJADOR.SueldoIntegrado * (cPeriodo.Dias + vINCAP - (vDiasInca + vDiasAuts)) * (vGuarderia / 100)

            ' CESANTIA Y VEJEZ patronal APORTACION VARIABLE ------------------------------------------------------------------
            'TOTAL APORTACION PATRONAL I = RETIRO + CESANTIA Y VEJEZ + INFONAVIT
            If mTRABAJADOR.SueldoIntegrado >= vTopeSalarioIntegrado25_ Then
                vCesantiaVejez2 = vTopeSalarioIntegrado * vIVST * (cPeriodo.Dias + vINCAP - (vDiasInca + vDiasAuts)) * (vCesantiaVejezPatronalAPortaVariable_ / 100)
                vInfonavitDescuento2 = (cCONCEPTOS("DNOM").Total + cCONCEPTOS("DPEND").Total) * (vInfonavitAportacion_ / 100)
            Else
                vCesantiaVejez2 = mTRABAJADOR.SueldoIntegrado * (cPeriodo.Dias + vINCAP - (vDiasInca + vDiasAuts)) * (vCesantiaVejezPatronalAPortaVariable_ / 100)
                vInfonavitDescuento2 = mTRABAJADOR.SueldoIntegrado * (cCONCEPTOS("DNOM").Total + cCONCEPTOS("DPEND").Total) * (vInfonavitAportacion_ / 100)
            End If


            'PREGUNTA 1
            cCONCEPTOS("PROIV").Total = vInvalidez

            'PREGUNTA 2
            cCONCEPTOS("PROCV").Total = vCesantiaVejez2

            'PROVISION
            cCONCEPTOS("PIMSP").Total = vCuotaFija + vExcedente + vPrestacionesPesos + vGastosMedicosPen + vRiesgoTrabajoPatron + vInvalidez + vGuarderias + vCesantiaVejez2


        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Multiplies SueldoIntegrado by period days plus the extra day minus DAUS, then by 0.05.
    ''' Example: salary 400, 15 days, DAUS 1 gives 400*14*0.05 = 280.
    ''' </summary>
    Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'PROVISION INFONAVIT
        Try
            'PREPROCESO

            'PROCESO
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cPeriodo As CLS_PERIODO = mPERIODO
            Dim dias_mes As Integer = System.DateTime.DaysInMonth(Year(cPeriodo.FechaInicial), Month(cPeriodo.FechaInicial))
            Dim vINCAP As Int32 = 0
            ' Adds one extra day only when all of these hold: the month has 31 days, the period
            ' category starts with Q, the period closes the month, the worker type starts with C,
            ' and PagoConfianza is on.
            If dias_mes = 31 And Mid(cPeriodo.Categoria, 1, 1) = "Q" And cPeriodo.IsMesFin = True And Mid(cTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then vINCAP = 1
            ' Converting DAUS to Int32 rounds any fractional absence total before it is
            ' subtracted.
            Dim vAUS As Int32 = cCONCEPTOS("DAUS").Total
            cCONCEPTOS("PINFP").Total = cTRABAJADOR.SueldoIntegrado * (cPeriodo.Dias + vINCAP - vAUS) * 0.05

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'PROVISION AGUINALDO
        Try
            'PREPROCESO
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'PROCESO
            Dim rows As DataRow()
            Dim vAguinaldo As Double
            Dim i As Integer
            ' The seniority index comes from DateDiff by year plus one. DateDiff counts
            ' calendar-year boundaries crossed, not full years. Example: hired in December with a
            ' period ending the next January gives 2.
            i = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' Finds the row for this worker type and seniority index. With no matching row,
            ' vAguinaldo stays 0 and PROAG is set to 0.
            rows = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & i & "'")
            If rows.Length > 0 Then
                ' Prorates the yearly aguinaldo days by the DNOM plus DPEND days over 365, then
                ' multiplies by the daily salary. Example: 15 entitlement days and 15 counted days
                ' give 15/365*15 ≈ 0.616 daily salaries.
                vAguinaldo = ((CInt(rows(0)("dias_aguinaldo")) / 365) * (cCONCEPTOS("DNOM").Total + cCONCEPTOS("DPEND").Total)) * mTRABAJADOR.SueldoDiario
            End If
            cCONCEPTOS("PROAG").Total = vAguinaldo

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'PROVISION AGUINALDO
        Try
            'PREPROCESO
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim cPeriodo As CLS_PERIODO = mPERIODO
            Dim dias_mes As Integer = System.DateTime.DaysInMonth(Year(cPeriodo.FechaInicial), Month(cPeriodo.FechaInicial))

            Dim vINCAP As Int32 = 0
            If dias_mes = 31 And Mid(cPeriodo.Categoria, 1, 1) = "Q" And cPeriodo.IsMesFin = True And Mid(cTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then vINCAP = 1

            'PROCESO
            Dim rows As DataRow()
            Dim vAguinaldo As Double
            Dim i As Integer
            ' The seniority index here comes from AniosCumplidos plus one, not from DateDiff as in
            ' PROAG.
            i = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            rows = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & i & "'")
            If rows.Length > 0 Then
                ' Same prorating as PROAG, except the extra day from the month-end rule is added
                ' to the counted days.
                vAguinaldo = ((CInt(rows(0)("dias_aguinaldo")) / 365) * (cCONCEPTOS("DNOM").Total + cCONCEPTOS("DPEND").Total + vINCAP)) * mTRABAJADOR.SueldoDiario
            End If
            cCONCEPTOS("AGUI").Total = vAguinaldo

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Provision vacaciones
        Try
            'PREPROCESO
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim cPeriodo As CLS_PERIODO = mPERIODO
            Dim dias_mes As Integer = System.DateTime.DaysInMonth(Year(cPeriodo.FechaInicial), Month(cPeriodo.FechaInicial))

            Dim vINCAP As Int32 = 0
            If dias_mes = 31 And Mid(cPeriodo.Categoria, 1, 1) = "Q" And cPeriodo.IsMesFin = True And Mid(cTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then vINCAP = 1

            'PROCESO
            Dim rows As DataRow()
            Dim vVacaciones As Double
            Dim i As Integer
            i = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            rows = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & i & "'")
            If rows.Length > 0 Then
                ' Uses dias_vacaciones with the same extra-day rule. Example: 12 vacation days
                ' over 16 counted days give 12/365*16 ≈ 0.526 daily salaries.
                vVacaciones = ((CInt(rows(0)("dias_vacaciones")) / 365) * (cCONCEPTOS("DNOM").Total + cCONCEPTOS("DPEND").Total + vINCAP)) * mTRABAJADOR.SueldoDiario
            End If
            cCONCEPTOS("PVAC").Total = vVacaciones

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'PROVISION PRIMA VACACIONES 
        Try
            'PREPROCESO
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'PROCESO
            Dim rows As DataRow()
            Dim vPRIMAVAC As Double
            Dim i As Integer
            i = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            rows = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & i & "'")
            If rows.Length > 0 Then
                Dim vDiasVAC As Int32 = rows(0)("dias_vacaciones")
                Dim vPorc As Double = rows(0)("porcentaje_prima")
                ' Vacation prorating without the extra day, scaled by porcentaje_prima. Example:
                ' 12 days, 15 counted days and 25 percent give 12/365*15*0.25 ≈ 0.123 daily
                ' salaries.
                vPRIMAVAC = ((vDiasVAC / 365) * (cCONCEPTOS("DNOM").Total + cCONCEPTOS("DPEND").Total)) * mTRABAJADOR.SueldoDiario * (vPorc / 100)
            End If
            cCONCEPTOS("PROPV").Total = vPRIMAVAC

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'PROVISION SAR
        Try
            'PREPROCESO
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim cPeriodo As CLS_PERIODO = mPERIODO
            Dim dias_mes As Integer = System.DateTime.DaysInMonth(Year(cPeriodo.FechaInicial), Month(cPeriodo.FechaInicial))
            Dim vINCAP As Int32 = 0
            If dias_mes = 31 And Mid(cPeriodo.Categoria, 1, 1) = "Q" And cPeriodo.IsMesFin = True And Mid(cTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then vINCAP = 1

            'PROCESO
            Dim vAUS As Int32 = cCONCEPTOS("DAUS").Total
            ' Same day count as PINFP but with factor 0.02. Example: salary 400, 15 days and DAUS
            ' 0 give 400*15*0.02 = 120.
            Dim vProvisionSAR As Double = mTRABAJADOR.SueldoIntegrado * (cPeriodo.Dias + vINCAP - vAUS) * .02
            cCONCEPTOS("SAR").Total = vProvisionSAR

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'AYUDA DE TRANSPORTE DEPORTES
        Try
            'PREPROCESO
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            'PROCESO
            If cTRABAJADOR.Activo = True Then
                If cTRABAJADOR.TipoTrabajador.Trim = "SAB" Then
                    If cTRABAJADOR.ClaveCompania.Trim = "003" And cTRABAJADOR.ClaveSucursal.Trim = "043" Then
                        cCONCEPTOS("AYDE").Total = 210
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function

    Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'TOTAL PERCEPCIONES

        Dim Concepto As CLS_CONCEPTO
        Try

            ' Both totals are reset first so that running this again does not keep adding onto the
            ' previous sum.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            ' A concept adds to PERC when its type is P and Totaliza is set, and to NOGR when its
            ' type is P and its class is AJUSTE. One concept can add to both totals.
            For Each Concepto In mCONCEPTOS
                If Concepto.TipoConcepto.Trim = "P" And Concepto.Totaliza = True Then mCONCEPTOS("PERC").Total += Concepto.Total
                If Concepto.TipoConcepto.Trim = "P" And Concepto.ClaseCon.Trim = "AJUSTE" Then mCONCEPTOS("NOGR").Total += Concepto.Total
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

End Class
