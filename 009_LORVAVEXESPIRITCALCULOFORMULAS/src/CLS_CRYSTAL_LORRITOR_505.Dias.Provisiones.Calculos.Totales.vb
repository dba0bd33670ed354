' Computes one worker's payroll day counts and provision amounts. Each method reads and writes
' Total (and sometimes Cap1) on entries of the shared concept collection, keyed by short codes.
' Several methods read totals that others write: DVIG feeds SEPD, DAUS and DINCAP feed PIMSP, DAUS
' feeds PINFP and SAR, and DNOM and DPEND feed the aguinaldo and vacation provisions. Callers must
' therefore run the producers before the consumers. Rates come from the global tables dbPORCIMSS,
' gdtREgPATRONALES and dbTIPOSINTEGRACION, and switches come from gPARAMS02. Every method catches
' its own exceptions and shows them in a message box instead of propagating them, and none sets a
' return value.
Imports LORVAVEX.ESPIRIT.CALCULO.UTILS
Imports LORVAVEX.ESPIRIT.CALCULO.REPORTES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_LORRITOR_505
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets DVIG.Total to the worked days. A captured DVIG wins through Cap1. Otherwise the value
    ''' is the worker's DiasTrabajados minus the DVAC, DIASC and DPXP totals, floored at zero.
    ''' Example: 15 worked days with DVAC 2, DIASC 1 and DPXP 0 gives 12.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTRAB As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mDiasDescontar01 As Double = 0.0
        Dim mDiasDescontar02 As Double = 0.0

        Try

            oTRAB = mTRABAJADOR
            oPERIODO = mPERIODO
            oCONCEPTOS = mCONCEPTOS

            'capturado?
            If oCONCEPTOS("DVIG").Capturado Then
                oCONCEPTOS("DVIG").Total = oCONCEPTOS("DVIG").Cap1
            Else
                ' Only this first group is subtracted. The second group serves just as the
                ' threshold test in the Q-category rule below.
                mDiasDescontar01 = oCONCEPTOS("DVAC").Total + oCONCEPTOS("DIASC").Total + oCONCEPTOS("DPXP").Total
                mDiasDescontar02 = oCONCEPTOS("DIASF").Total + oCONCEPTOS("DIASO").Total + oCONCEPTOS("DIASP").Total + oCONCEPTOS("DIASR").Total + oCONCEPTOS("DIASS").Total

                oCONCEPTOS("DVIG").Total = oTRAB.DiasTrabajados - mDiasDescontar01

                ' With PagoVigencia "NO" in a period whose category starts with Q, the deduction
                ' is dropped when the second group of absences exceeds the worked days. DVIG then
                ' keeps the full DiasTrabajados, for example 15 rather than 12.
                If gPARAMS02.PagoVigencia = "NO" AndAlso (Mid(oPERIODO.Categoria, 1, 1) = "Q" And mDiasDescontar02 > oTRAB.DiasTrabajados) Then
                    oCONCEPTOS("DVIG").Total = oTRAB.DiasTrabajados
                End If

                ' Keeps the subtraction from going negative. Example: 5 worked days against 7
                ' deducted would otherwise store -2.
                If oCONCEPTOS("DVIG").Total < 0 Then
                    oCONCEPTOS("DVIG").Total = 0
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & oTRAB.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets SEPD Cap1 to DNOM/6 and SEPD Total to DVIG/6, then overwrites DAUS.Total. Because DAUS
    ''' is rewritten here, running c_DAUS_DiasAusentismos afterwards replaces this value, and
    ''' running it before lets this method's value stand. Example: DVIG 12 on a 14-day period gives
    ''' a SEPD.Total of 2.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim oTRAB As CLS_TRABAJADORc

        Try

            oTRAB = mTRABAJADOR
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mDIv

            If gPARAMS02.PagoVigencia = "NO" Then
                mDIv = oCONCEPTOS("DNOM").Total / 6
            Else
                mDIv = oCONCEPTOS("DVIG").Total / 6
            End If

            oCONCEPTOS("SEPD").Cap1 = oCONCEPTOS("DNOM").Total / 6
            oCONCEPTOS("SEPD").Total = oCONCEPTOS("DVIG").Total / 6
            ' A 7-day period gets no SEPD amount at all, whatever DNOM and DVIG hold.
            If oPeriodo.Dias = 7 Then
                oCONCEPTOS("SEPD").Cap1 = 0
                oCONCEPTOS("SEPD").Total = 0
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                ' With PagoVigencia "NO", DAUS becomes the sum of eight absence totals, including
                ' DINCAP, DIASM and DIAST, which c_DVIG does not deduct. Otherwise it becomes the
                ' fixed 7.
                oCONCEPTOS("DAUS").Total = oCONCEPTOS("DIASF").Total + oCONCEPTOS("DINCAP").Total + oCONCEPTOS("DIASM").Total + oCONCEPTOS("DIAST").Total + oCONCEPTOS("DIASO").Total + oCONCEPTOS("DIASP").Total + oCONCEPTOS("DIASR").Total + oCONCEPTOS("DIASS").Total

            Else
                oCONCEPTOS("DAUS").Total = 7

            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & oTRAB.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A nonzero Cap1 or the Capturado flag makes the captured value win, so a captured zero is
    ''' still honoured when Capturado is set. Otherwise the worker's DiasAusentismo is used.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim oTRAB As CLS_TRABAJADORc = mTRABAJADOR

            Dim oCONCEPTOS = mCONCEPTOS
            If oCONCEPTOS("DAUS").Cap1 <> 0 Or oCONCEPTOS("DAUS").Capturado Then
                oCONCEPTOS("DAUS").Total = oCONCEPTOS("DAUS").Cap1
            Else
                oCONCEPTOS("DAUS").Total = oTRAB.DiasAusentismo
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the worker's absence rows of type PE dated within the period and stores that count in
    ''' DPE.Total. If the worker has no absence table, DPE becomes 0.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim oTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim dts As DataTable = oTRAB.GetAusentismos
            Dim mDPE As Integer
            Dim mFiltro As String

            If dts Is Nothing = False Then

                ' Both date bounds are inclusive, so a row dated on FechaFinal counts. Each
                ' matching row adds one, so two rows for the same date count as two days.
                mFiltro = "(fecha_ausentismo>=#" & Format(oPERIODO.FechaInicial, "MM/dd/yyyy") & "#)" & _
                 " AND " & _
                 "(fecha_ausentismo<=#" & Format(oPERIODO.FechaFinal, "MM/dd/yyyy") & "#)" & _
                 " AND " & _
                 "(tipo_ausentismo IN ('PE'))"
                mDPE = dts.Select(mFiltro).Length

            End If
            oCONCEPTOS("DPE").Total = mDPE
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's DiasDescanso into DDESC.Total unconditionally. Unlike DAUS and DINCAP,
    ''' no captured value is consulted.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim oTRAB As CLS_TRABAJADORc = mTRABAJADOR
            mCONCEPTOS("DDESC").Total = oTRAB.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture rule as c_DAUS_DiasAusentismos: a nonzero Cap1 or Capturado wins, otherwise the
    ''' worker's DiasIncapacidad is used.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim oTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS = mCONCEPTOS
            If oCONCEPTOS("DINCAP").Cap1 <> 0 Or oCONCEPTOS("DINCAP").Capturado Then
                oCONCEPTOS("DINCAP").Total = oCONCEPTOS("DINCAP").Cap1
            Else
                oCONCEPTOS("DINCAP").Total = oTRAB.DiasIncapacidad
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the employer contribution provision from the most recent rate row. It sums eight
    ''' components into PIMSP.Total and also publishes the IV and CV components as PROIV and PROCV.
    ''' Some components use the period days less incapacity; others use the period days less
    ''' incapacity and other absences.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mUMA As Double, mUMAc As Double, mSM As Double
            Dim mCFP As Double, mCPP As Double, mPDP As Double, mCRPP As Double
            Dim mTOTAL As Double
            Dim mTF As Integer, mPF As Integer
            Dim mTPF As Double, mTCP As Double
            Dim drP As DataRow
            Dim mIVP As Double, mGUARD As Double, mIVSt As Double, mTRIES As Double, mRetiro As Double, mCVP As Double
            Dim IMSS01 As Double, IMSS03 As Double, mPIMSP As Double
            Dim mTOTALA As Double
            Dim oRPATRONALES As DataRow()
            Dim mPolizaRT As Double, mPRT As Double
            Dim mPRTTEMP As Double
            Dim mPIMSSSuma As Double
            Dim mInfonavit As Double
            Dim mGuarderias As Double
            Dim dbRow As DataRow
            Dim mRecargos As Double
            Dim mPorcentaje As Double

            ' mSM is the UMA or the DF minimum wage, depending on the concept's AplicaUma flag.
            ' Example: a base of 100 gives mUMA 300, the threshold for the excess component, and
            ' mUMAc 2500, the cap used for IV and CV.
            mSM = IIf(oCONCEPTOS("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            mUMAc = mSM * 25
            mUMA = mSM * 3

            Dim mdiasmes As Integer = DateTime.DaysInMonth(Year(oPERIODO.FechaInicial), Month(oPERIODO.FechaInicial))
            Dim ajuste As Integer = 0

            'BUSCAR EN LA TABLA EL PORCENTAJE
            oRPATRONALES = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")

            ' The select keeps rate rows dated on or before now, newest first, so row 0 holds the
            ' rates in force. With no row, every rate stays 0, and so does every component except
            ' the risk one.
            If oRPATRONALES.Length > 0 Then
                drP = oRPATRONALES(0)
                mCFP = drP("cfp")
                mCPP = drP("cpp")
                mPDP = drP("pdp")
                mCRPP = drP("crpp")
                mIVP = drP("ivp")
                mGUARD = drP("guard")
                mIVSt = drP("ivst")
                ' Only retiro, cvp and APINF fall back to 0 on null. A null in any other rate
                ' column raises while converting to Double and ends in the message box.
                mRetiro = IIf(IsDBNull(drP("retiro")) = False, drP("retiro"), 0)
                mCVP = IIf(IsDBNull(drP("cvp")) = False, drP("cvp"), 0)
                mInfonavit = IIf(IsDBNull(drP("APINF")) = False, drP("APINF"), 0)
            End If

            'Para los calculos primero resto las faltas y los incapacidades

            mTF = oCONCEPTOS("DAUS").Total - oCONCEPTOS("DINCAP").Total
            ' mTF holds absences other than incapacity (DAUS minus DINCAP), and mPF holds the
            ' incapacity days. Example: DAUS 3 and DINCAP 1 give mTF 2 and mPF 1.
            mPF = oCONCEPTOS("DINCAP").Total

            ' The risk percentage comes from the worker's employer-registration row. If no row is
            ' found, the risk component is 0.
            oRPATRONALES = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If oRPATRONALES.Length > 0 Then
                drP = oRPATRONALES.First
                mPolizaRT = drP.Item("RIESGO_TRABAJO")

            Else
                mPolizaRT = 0
            End If


            ' cfp, pdp and crpp are charged on the days less incapacity only; ajuste stays 0 in
            ' this method. Example: a 15-day period, mPF 1, mSM 100 and cfp 20 give 100 * 14 *
            ' 0.20 = 280.
            mCFP = mSM * (oPERIODO.Dias + ajuste - mPF) * (mCFP / 100)
            ' cpp applies only to the part of the integrated salary above mUMA. Example: salary
            ' 450, mUMA 300, 14 days and cpp 1.1 give 150 * 14 * 0.011 = 23.1.
            If mTRABAJADOR.SueldoIntegrado > mUMA Then
                mCPP = (mTRABAJADOR.SueldoIntegrado - mUMA) * (oPERIODO.Dias + ajuste - mPF) * (mCPP / 100)
            Else
                mCPP = 0
            End If
            mPDP = mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + ajuste - mPF) * (mPDP / 100)
            mCRPP = mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + ajuste - mPF) * (mCRPP / 100)
            ' Risk, IV, nursery and CV all use the days less both incapacity and other absences.
            mPRT = mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + ajuste - (mPF + mTF)) * (mPolizaRT / 100)


            ' At or above mUMAc, IV is computed from mSM times the table's ivst factor instead of
            ' from the integrated salary. CV below follows the same switch.
            If mTRABAJADOR.SueldoIntegrado >= mUMAc Then
                mIVP = mSM * mIVSt * (oPERIODO.Dias - (mPF + mTF)) * (mIVP / 100)
            Else
                mIVP = mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + ajuste - (mPF + mTF)) * (mIVP / 100)
            End If

            mGuarderias = mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + ajuste - (mPF + mTF)) * (mGUARD / 100)

            If mTRABAJADOR.SueldoIntegrado >= mUMAc Then
                mCVP = mSM * mIVSt * (oPERIODO.Dias + ajuste - (mPF + mTF)) * (mCVP / 100)
                mTOTAL = oCONCEPTOS("DNOM").Total
                mTOTALA = oCONCEPTOS("DPEND").Total
                mPorcentaje = mInfonavit / 100
            Else
                mCVP = mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + ajuste - (mPF + mTF)) * (mCVP / 100)
                mTOTAL = mTRABAJADOR.SueldoIntegrado
                mTOTALA = oCONCEPTOS("DNOM").Total
                mTOTALA = oCONCEPTOS("DPEND").Total
                mPorcentaje = mInfonavit / 100
            End If

            oCONCEPTOS("PROIV").Total = mIVP
            oCONCEPTOS("PROCV").Total = mCVP
            ' PROIV and PROCV repeat two of the summed components, so adding them to PIMSP
            ' downstream would count them twice.
            oCONCEPTOS("PIMSP").Total = mCFP + mCPP + mPDP + mCRPP + mPRT + mIVP + mGuarderias + mCVP


        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 5% of the integrated salary times the period days plus ajuste minus DAUS. The extra
    ''' day applies only when all of these hold: the starting month has 31 days, the category starts
    ''' with Q, IsMesFin is set, the worker type starts with C, and PagoConfianza is on. Example:
    ''' salary 500, 15 days, DAUS 2 and ajuste 1 give 500 * 14 * 0.05 = 350.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim otrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim mdiasmes As Integer = DateTime.DaysInMonth(Year(oPERIODO.FechaInicial), Month(oPERIODO.FechaInicial))
            Dim mINFON As Double
            Dim ajuste As Integer = 0

            If mdiasmes = 31 And Mid(oPERIODO.Categoria, 1, 1) = "Q" And oPERIODO.IsMesFin = True And Mid(otrab.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                ajuste = 1
            End If

            Dim mDAUS As Integer = oCONCEPTOS("DAUS").Total
            mINFON = otrab.SueldoIntegrado * (oPERIODO.Dias + ajuste - mDAUS) * 0.05
            oCONCEPTOS("PINFP").Total = mINFON

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Accrues aguinaldo as dias_aguinaldo/365 of the DNOM + DPEND days, times the daily salary. If
    ''' no table row matches, PROAG is 0. Example: 15 aguinaldo days, DNOM 14, DPEND 1 and a daily
    ''' salary of 200 give 15/365 * 15 * 200 ≈ 123.29.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mDiasAguinaldo As Double

            ' DateDiff by year counts calendar-year boundaries, and the +1 counts the year in
            ' progress. A December hire seen in January therefore already gets seniority 2.
            Dim antiguedad As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' The lookup needs an exact row for each worker type and seniority value. A seniority
            ' with no row in the table gives a zero provision.
            Dim dbRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")

            If dbRow.Length > 0 Then
                mDiasAguinaldo = (((CInt(dbRow(0)("dias_aguinaldo")) / 365) * (oCONCEPTOS("DNOM").Total + oCONCEPTOS("DPEND").Total)) * mTRABAJADOR.SueldoDiario)
            End If

            oCONCEPTOS("PROAG").Total = mDiasAguinaldo

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same as c_PROAG_PROVISION_AGUINALDO_, but it writes AGUI and adds the one-day adjustment to
    ''' the DNOM + DPEND days. The adjustment uses the same five conditions as
    ''' c_PINFP_PROVISION_INFONAVIT_.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO = mPERIODO

            Dim mdiasmes As Integer = DateTime.DaysInMonth(Year(oPERIODO.FechaInicial), Month(oPERIODO.FechaInicial))
            Dim AGUIajuste As Integer = 0
            Dim mDiasAguinaldo As Double

            If mdiasmes = 31 And Mid(oPERIODO.Categoria, 1, 1) = "Q" And oPERIODO.IsMesFin = True And Mid(oTRAB.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                AGUIajuste = 1
            End If

            Dim antiguedad As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim dbRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")

            If dbRow.Length > 0 Then
                mDiasAguinaldo = (((CInt(dbRow(0)("dias_aguinaldo")) / 365) * (oCONCEPTOS("DNOM").Total + oCONCEPTOS("DPEND").Total + AGUIajuste)) * mTRABAJADOR.SueldoDiario)
            End If

            oCONCEPTOS("AGUI").Total = mDiasAguinaldo


        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation provision: dias_vacaciones/365 of DNOM + DPEND plus the adjustment day, times the
    ''' daily salary, stored in PVAC. Example: 12 vacation days, 15 days with no adjustment and a
    ''' daily salary of 200 give about 98.63.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO = mPERIODO

            Dim mdiasmes As Integer = DateTime.DaysInMonth(Year(oPERIODO.FechaInicial), Month(oPERIODO.FechaInicial))
            Dim mVACAajuste As Integer = 0
            Dim mDiasVacaciones As Double

            If mdiasmes = 31 And Mid(oPERIODO.Categoria, 1, 1) = "Q" And oPERIODO.IsMesFin = True And Mid(oTRAB.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                mVACAajuste = 1
            End If
            Dim antiguedad As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim dbRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")

            If dbRow.Length > 0 Then
                mDiasVacaciones = (((CInt(dbRow(0)("dias_vacaciones")) / 365) * (oCONCEPTOS("DNOM").Total + oCONCEPTOS("DPEND").Total + mVACAajuste)) * mTRABAJADOR.SueldoDiario)
            End If

            oCONCEPTOS("PVAC").Total = mDiasVacaciones

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the PVAC base without the adjustment day, scaled by porcentaje_prima/100. Example: 12
    ''' days, 15 worked, a daily salary of 200 and a premium of 25 give about 98.63 * 0.25 ≈ 24.66.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRAB As CLS_TRABAJADORc = mTRABAJADOR

            Dim mPorcentaje As Double
            Dim mDiasVacaciones As Double

            Dim antiguedad As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim dbRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")

            If dbRow.Length > 0 Then
                Dim mDias As Integer = dbRow(0)("dias_vacaciones")
                Dim mProRata As Double = dbRow(0)("porcentaje_prima")
                ' In VB, / on an Integer yields a Double, so mDias/365 keeps its fraction and does
                ' not truncate to 0.
                mDiasVacaciones = (((mDias / 365) * (oCONCEPTOS("DNOM").Total + oCONCEPTOS("DPEND").Total)) * mTRABAJADOR.SueldoDiario * (mProRata / 100))
            End If

            oCONCEPTOS("PROPV").Total = mDiasVacaciones

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Computes 2% of the integrated salary over the same day base as c_PINFP_PROVISION_INFONAVIT_,
    ''' including the extra day. Example: salary 500, 15 days, DAUS 2 and no adjustment give 500 *
    ''' 13 * 0.02 = 130.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim mdiasmes As Integer = DateTime.DaysInMonth(Year(oPERIODO.FechaInicial), Month(oPERIODO.FechaInicial))
            Dim mSAR As Double
            Dim ajuste As Integer = 0

            If mdiasmes = 31 And Mid(oPERIODO.Categoria, 1, 1) = "Q" And oPERIODO.IsMesFin = True And Mid(oTRAB.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                ajuste = 1
            End If
            Dim mDAUS As Integer = oCONCEPTOS("DAUS").Total

            mSAR = mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + ajuste - mDAUS) * 0.02

            oCONCEPTOS("SAR").Total = mSAR

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets AYDE.Total to a fixed 210 only for an active SAB worker in company 003, branch 043. For
    ''' anyone else AYDE keeps whatever Total it already had.
    ''' </summary>
    Public Function c_AYDE_Deportes_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRAB As CLS_TRABAJADORc = mTRABAJADOR


            If oTRAB.Activo = True AndAlso oTRAB.TipoTrabajador.Trim = "SAB" AndAlso (oTRAB.ClaveCompania.Trim = "003" And oTRAB.ClaveSucursal.Trim = "043") Then

                oCONCEPTOS("AYDE").Total = 210
            End If

        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Totals the collection: PERC receives every P-type concept with Totaliza set, and NOGR
    ''' receives every P-type concept of class AJUSTE. A concept can count toward both. Run this
    ''' after all P-type totals are final.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            Dim oC_CONCEPTO As CLS_CONCEPTO

            ' Zeroing first keeps repeated runs from accumulating onto the previous sums.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0

            For Each oC_CONCEPTO In mCONCEPTOS
                If oC_CONCEPTO.TipoConcepto.Trim = "P" And oC_CONCEPTO.Totaliza Then
                    mCONCEPTOS("PERC").Total += oC_CONCEPTO.Total
                End If
                If oC_CONCEPTO.TipoConcepto.Trim = "P" And oC_CONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += oC_CONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function


End Class
