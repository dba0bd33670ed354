' Computes a worker's day counts and employer provisions for one payroll period, writing each
' result into the Total of a named concept in the shared concepts collection. The methods return
' nothing useful; they talk to each other only through that collection, global parameters in
' gPARAMS02 and lookup tables in MOD_TABLAS. Later methods read Totals that earlier ones set
' (DNOM, DPEND, DAUS, DINCAP, DVIG), so each result depends on what those concepts hold when the
' method runs. Both c_DAUS_DiasAusentismos and c_SEPD_SeptimoDia write DAUS, and whichever runs
' last sets the value the provisions deduct. Each method catches its own errors and shows them in
' a message box, so a failure leaves that concept as it was and the run goes on.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_DRANORO_027
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets DVIG. A captured value (Cap1) wins; otherwise it is worked days minus the DVAC, DIASC
    ''' and DPXP Totals, floored at zero. For example, 15 worked days with DVAC 3, DIASC 0 and DPXP
    ''' 1 gives 11. Those three concepts must already hold their Totals for this period.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim l_TRABAJADOR As CLS_TRABAJADORc
        Dim l_PERIODO As CLS_PERIODO
        Dim l_CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            l_TRABAJADOR = mTRABAJADOR
            l_PERIODO = mPERIODO
            l_CONCEPTOS = mCONCEPTOS

            If l_CONCEPTOS("DVIG").Capturado = True Then
                l_CONCEPTOS("DVIG").Total = l_CONCEPTOS("DVIG").Cap1
            Else
                Dim mDVAC_DIASC_DPXP As Double = l_CONCEPTOS("DVAC").Total + l_CONCEPTOS("DIASC").Total + l_CONCEPTOS("DPXP").Total
                ' This absence sum is used only for the half-month override below and is never
                ' stored.
                Dim mDAUS As Double = l_CONCEPTOS("DIASF").Total + l_CONCEPTOS("DIASO").Total + l_CONCEPTOS("DIASP").Total + l_CONCEPTOS("DIASR").Total + l_CONCEPTOS("DIASS").Total

                l_CONCEPTOS("DVIG").Total = l_TRABAJADOR.DiasTrabajados - mDVAC_DIASC_DPXP
                ''' ================================================================================================
                ''' Valida con PARAMETROS DEL SISTEMA, pagar la VIGENCIA a los AUSENTISMOS en QUINCENA
                ''' ================================================================================================
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' Applies only when PagoVigencia is "NO": in a period whose category starts
                    ' with "Q", absences above worked days restore DVIG to the full worked days.
                    ' For example, 15 worked days with 16 absence days gives DVIG 15.
                    If Mid(l_PERIODO.Categoria, 1, 1) = "Q" And mDAUS > l_TRABAJADOR.DiasTrabajados Then
                        l_CONCEPTOS("DVIG").Total = l_TRABAJADOR.DiasTrabajados
                    End If
                End If
                ''' ================================================================================================
                If l_CONCEPTOS("DVIG").Total < 0 Then
                    l_CONCEPTOS("DVIG").Total = 0
                End If
            End If
        Catch ex As Exception
            ' The message includes the worker key; DVIG keeps whatever value it had when the
            ' exception was raised.
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & l_TRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets SEPD and then overwrites DAUS. For example, DNOM 12 gives Cap1 2, and Total 2 when
    ''' PagoVigencia is "NO". Any DAUS written earlier by c_DAUS_DiasAusentismos is replaced here,
    ''' so provisions run after this method deduct this method's DAUS.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim SDIA As Double
        Dim l_TRABAJADOR As CLS_TRABAJADORc
        Try

            l_TRABAJADOR = mTRABAJADOR
            Dim l_PERIODO As CLS_PERIODO = mPERIODO
            Dim l_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ''' ================================================================================================
            ''' Le calcula el Septimo Dia por el total del Nominal para despues de ( aplica el descuento )
            ''' ================================================================================================
            If gPARAMS02.PagoVigencia = "NO" Then SDIA = l_CONCEPTOS("DNOM").Total / 6 Else SDIA = l_CONCEPTOS("DVIG").Total / 6
            ''' ================================================================================================
            l_CONCEPTOS("SEPD").Cap1 = l_CONCEPTOS("DNOM").Total / 6
            ' Seventh-day pay is one day for every six counted (nominal days when PagoVigencia
            ' is "NO", otherwise days in force). Cap1 keeps the same ratio over DNOM.
            l_CONCEPTOS("SEPD").Total = SDIA
            ' A period of exactly 7 days clears both SEPD values after they have been computed.
            If l_PERIODO.Dias = 7 Then
                l_CONCEPTOS("SEPD").Cap1 = 0
                l_CONCEPTOS("SEPD").Total = 0
            End If
            ''' ================================================================================================
            If gPARAMS02.PagoVigencia = "NO" Then
                ' This absence sum adds DINCAP, DIASM and DIAST to the concepts used in
                ' c_DVIG_DiasTrabajados. Because it includes DINCAP, c_PIMSP_PROVISION_IMSS_ later
                ' subtracts DINCAP back out.
                l_CONCEPTOS("DAUS").Total = l_CONCEPTOS("DIASF").Total + l_CONCEPTOS("DINCAP").Total + l_CONCEPTOS("DIASM").Total + l_CONCEPTOS("DIAST").Total + l_CONCEPTOS("DIASO").Total + l_CONCEPTOS("DIASP").Total + l_CONCEPTOS("DIASR").Total + l_CONCEPTOS("DIASS").Total
            Else
                ' Under any other PagoVigencia value, DAUS becomes the constant 7, whatever the
                ' period length.
                l_CONCEPTOS("DAUS").Total = 7
            End If
            ''' ================================================================================================
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & l_TRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DAUS from a captured Cap1 or from the worker's absence days. The Capturado test lets a
    ''' captured zero override the worker's count.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim l_TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim l_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If l_CONCEPTOS("DAUS").Cap1 <> 0 Or l_CONCEPTOS("DAUS").Capturado = True Then
                l_CONCEPTOS("DAUS").Total = l_CONCEPTOS("DAUS").Cap1
            Else
                l_CONCEPTOS("DAUS").Total = l_TRABAJADOR.DiasAusentismo
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Counts the worker's absence rows of type 'PE' dated within the period, both ends inclusive,
    ''' and stores the count in DPE. Each matching row counts as one day; rows on the 3rd and the
    ''' 10th give 2.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim l_TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim l_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim l_PERIODO As CLS_PERIODO = mPERIODO

            ' If the worker returns no table, VlrDias stays at its default 0, so DPE is still
            ' overwritten with 0.
            Dim rxAUS As DataTable = l_TRABAJADOR.GetAusentismos()
            Dim VlrDias As Integer
            Dim filtro As String
            If Not rxAUS Is Nothing Then
                ' DataTable.Select expects date literals between # signs in month/day/year order,
                ' which is why both bounds are formatted as MM/dd/yyyy.
                filtro = "(fecha_ausentismo>=#" & Format(l_PERIODO.FechaInicial, "MM/dd/yyyy") & "#)" & " AND " & _
                 "(fecha_ausentismo<=#" & Format(l_PERIODO.FechaFinal, "MM/dd/yyyy") & "#)" & " AND " & _
                 "(tipo_ausentismo IN ('PE'))"
                VlrDias = rxAUS.Select(filtro).Length

            End If
            l_CONCEPTOS("DPE").Total = VlrDias
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' Copied straight from the worker, with no captured-value override as DAUS and DINCAP
            ' have.
            mCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim l_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Same capture rule as DAUS: a nonzero Cap1 or the Capturado flag takes precedence
            ' over the worker's incapacity days.
            If l_CONCEPTOS("DINCAP").Cap1 <> 0 Or l_CONCEPTOS("DINCAP").Capturado = True Then
                l_CONCEPTOS("DINCAP").Total = l_CONCEPTOS("DINCAP").Cap1
            Else
                l_CONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the IMSS provision from eight employer components, each a daily base times chargeable
    ''' days times a rate percentage. It also stores two of those components in PROIV and PROCV.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim l_PERIODO As CLS_PERIODO = mPERIODO
            Dim l_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' The daily base is the UMA when the PIMSP concept's AplicaUma is "SI"; otherwise it
            ' is the minimum wage parameter. The 3x and 25x thresholds below scale from this base.
            Dim mUMA As Double = IIf(l_CONCEPTOS("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mUMA_25 As Double = mUMA * 25
            Dim mUMA_3 As Double = mUMA * 3
            Dim mDAYSIN As Double = Date.DaysInMonth(Year(l_PERIODO.FechaInicial), Month(l_PERIODO.FechaInicial))
            ' Stays 0 in this method, so unlike the INFONAVIT, SAR, AGUI and PVAC provisions no
            ' extra day is ever added here.
            Dim mPAGAGUI As Integer = 0

            Dim mPIMSS As Double
            Dim mPIMSS_EX As Double

            Dim mPIMSS_PEN As Double
            Dim mPIMSS_INV As Double = 0
            Dim mCFP As Double = 0
            Dim mCPP As Double = 0
            Dim mPDP As Double = 0
            Dim mCRPP As Double = 0
            Dim mIVP As Double = 0
            Dim mGRAN As Double = 0
            Dim mIVST As Double = 0
            Dim mSDIMSS As Double
            Dim mIVPAT As Double
            Dim mSAR_RET As Double = 0
            Dim mPROV_EXEC_A As Double = 0
            Dim mEXEC_A_PAT As Double = 0
            Dim mDINCAP As Integer
            Dim mDAUS As Integer
            Dim mINDEMN As Double
            Dim mINDEMN_EX As Double
            ' Sorting by FECHA descending makes idr(0) the newest rate row dated on or before now.
            ' If no row matches, every rate stays 0 and every component comes out 0.
            Dim idr() = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            If idr.Length > 0 Then
                Dim rx = idr(0)
                mCFP = CDbl(rx("cfp"))
                mCPP = CDbl(rx("cpp"))
                mPDP = CDbl(rx("pdp"))
                mCRPP = CDbl(rx("crpp"))
                mIVP = CDbl(rx("ivp"))
                mGRAN = CDbl(rx("guard"))
                mIVST = CDbl(rx("ivst"))
                ' Only retiro, cvp and APINF are guarded against DBNull; a null in any other rate
                ' column throws, and the whole provision is skipped through the Catch.
                mSAR_RET = CDbl(IIf(Not IsDBNull(rx("retiro")), rx("retiro"), 0))
                mPROV_EXEC_A = CDbl(IIf(Not IsDBNull(rx("cvp")), rx("cvp"), 0))
                mEXEC_A_PAT = CDbl(IIf(Not IsDBNull(rx("APINF")), rx("APINF"), 0))
            End If
            Dim mDIASCALC As Integer = mPERIODO.Dias
            ' Assigned to Integer, so fractional DINCAP and DAUS Totals are rounded to whole days.
            mDINCAP = l_CONCEPTOS("DINCAP").Total

            ' Removes incapacity from DAUS because DAUS may already include DINCAP. For example,
            ' DAUS 3 and DINCAP 1 give mDAUS 2, so the deductions below (DINCAP + mDAUS) come to 3
            ' days, not 4.
            mDAUS = l_CONCEPTOS("DAUS").Total - l_CONCEPTOS("DINCAP").Total
            ''' ================================================================================================
            Dim mPORC_RP As Double
            ' Takes the work-risk percentage from the first registration row matching the worker
            ' key; with no row it is 0 and mPIMSS_INV is 0.
            Dim idr1() = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If idr1.Length > 0 Then
                Dim rx = idr1(0)
                mPORC_RP = CDbl(rx("RIESGO_TRABAJO"))
            Else
                mPORC_RP = 0
            End If
            ''' ================================================================================================
            mPIMSS = mUMA * (mDIASCALC + mPAGAGUI - mDINCAP) * (mCFP / 100)
            ' Charged only on the part of the integrated salary above three times the base. For
            ' example, base 100 and salary 450 charge the 150 excess per day at cpp percent.
            If mTRABAJADOR.SueldoIntegrado > mUMA_3 Then
                mPIMSS_EX = (mTRABAJADOR.SueldoIntegrado - mUMA_3) * (mDIASCALC + mPAGAGUI - mDINCAP) * (mCPP / 100)
            Else
                mPIMSS_EX = 0
            End If
            mPIMSS_PEN = mTRABAJADOR.SueldoIntegrado * (mDIASCALC + mPAGAGUI - mDINCAP) * (mPDP / 100)
            mINDEMN = mTRABAJADOR.SueldoIntegrado * (mDIASCALC + mPAGAGUI - mDINCAP) * (mCRPP / 100)
            ' Unlike the three lines above, the risk component also deducts non-incapacity
            ' absences.
            mPIMSS_INV = mTRABAJADOR.SueldoIntegrado * (mDIASCALC + mPAGAGUI - (mDINCAP + mDAUS)) * (mPORC_RP / 100)
            ''' ==================================================================================================
            Dim mAFECTADOS As Double = 0
            ' At or above 25 times the base, PROIV is computed on base times mIVST instead of the
            ' integrated salary.
            If mTRABAJADOR.SueldoIntegrado >= mUMA_25 Then
                mIVPAT = mUMA * mIVST * (mDIASCALC - (mDINCAP + mDAUS)) * (mIVP / 100)
            Else
                mIVPAT = mTRABAJADOR.SueldoIntegrado * (mDIASCALC + mPAGAGUI - (mDINCAP + mDAUS)) * (mIVP / 100)
            End If
            ''' ================================================================================================
            mINDEMN_EX = mTRABAJADOR.SueldoIntegrado * (mDIASCALC + mPAGAGUI - (mDINCAP + mDAUS)) * (mGRAN / 100)

            ' The same 25x switch applies to PROCV, at the cvp rate.
            If mTRABAJADOR.SueldoIntegrado >= mUMA_25 Then
                mSDIMSS = mUMA * mIVST * (mDIASCALC + mPAGAGUI - (mDINCAP + mDAUS)) * (mPROV_EXEC_A / 100)
                mAFECTADOS = l_CONCEPTOS("DNOM").Total + l_CONCEPTOS("DPEND").Total
                Dim mADPINF = (mEXEC_A_PAT / 100)
            Else
                mSDIMSS = mTRABAJADOR.SueldoIntegrado * (mDIASCALC + mPAGAGUI - (mDINCAP + mDAUS)) * (mPROV_EXEC_A / 100)
                mAFECTADOS = mTRABAJADOR.SueldoIntegrado
                mAFECTADOS = l_CONCEPTOS("DNOM").Total + l_CONCEPTOS("DPEND").Total
                Dim mADPINF = (mEXEC_A_PAT / 100)
            End If

            ' PROIV and PROCV are stored on their own and are also counted in the PIMSP sum below.
            l_CONCEPTOS("PROIV").Total = mIVPAT
            l_CONCEPTOS("PROCV").Total = mSDIMSS
            ''' ================================================================================================
            l_CONCEPTOS("PIMSP").Total = mPIMSS + mPIMSS_EX + mPIMSS_PEN + mINDEMN + mPIMSS_INV + mIVPAT + mINDEMN_EX + mSDIMSS
            ''' ================================================================================================
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' INFONAVIT provision at 5% of integrated salary over period days plus the possible extra day,
    ''' minus DAUS. For example, salary 500, 15 days, extra day 1 and DAUS 2 give 500 * 14 * 0.05 =
    ''' 350.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim l_TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim l_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim l_PERIODO As CLS_PERIODO = mPERIODO

            Dim mDAYSIN As Integer = Date.DaysInMonth(Year(l_PERIODO.FechaInicial), Month(l_PERIODO.FechaInicial))
            Dim mPAGAGUI As Integer = 0
            ' The extra day applies only when every one of these conditions holds: the period
            ' starts in a 31-day month, its category starts with "Q", it closes the month, the
            ' worker type starts with "C", and PagoConfianza is on.
            If mDAYSIN = 31 And Mid(l_PERIODO.Categoria, 1, 1) = "Q" And l_PERIODO.IsMesFin = True And Mid(l_TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then mPAGAGUI = 1
            ' Assigned to Integer, so a fractional DAUS is rounded to a whole number of days.
            Dim mDAUS As Integer = l_CONCEPTOS("DAUS").Total
            l_CONCEPTOS("PINFP").Total = l_TRABAJADOR.SueldoIntegrado * (l_PERIODO.Dias + mPAGAGUI - mDAUS) * (5 / 100)
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Accrues the aguinaldo on DNOM plus DPEND days at the table's yearly aguinaldo days over 365.
    ''' For example, 15 table days, 15 period days and a daily wage of 300 give about 184.93. If no
    ''' table row matches the worker type and seniority, PROAG becomes 0.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim l_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Seniority counts completed years up to the period end. A worker hired in
            ' December with the period ending the next January gets 1.
            Dim mANTIG As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim mPAGOAGUI As Double
            Dim idr() = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIG & "'")
            If idr.Length > 0 Then
                Dim rx = idr(0)
                mPAGOAGUI = (CInt(rx("dias_aguinaldo")) / 365) * (l_CONCEPTOS("DNOM").Total + l_CONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            l_CONCEPTOS("PROAG").Total = mPAGOAGUI
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same accrual as c_PROAG_PROVISION_AGUINALDO_, but the counted days include the extra day
    ''' under the same conditions as INFONAVIT, and the result goes to AGUI.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim l_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim l_TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim l_PERIODO As CLS_PERIODO = mPERIODO
            Dim mDAYSIN As Integer = Date.DaysInMonth(Year(l_PERIODO.FechaInicial), Month(l_PERIODO.FechaInicial))
            Dim mPAGAGUI As Integer = 0
            If mDAYSIN = 31 And Mid(l_PERIODO.Categoria, 1, 1) = "Q" And l_PERIODO.IsMesFin = True And Mid(l_TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then mPAGAGUI = 1

            Dim mANTIG As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim mPAGOAGUI As Double
            Dim idr() = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIG & "'")
            If idr.Length > 0 Then
                Dim rx = idr(0)
                mPAGOAGUI = (CInt(rx("dias_aguinaldo")) / 365) * (l_CONCEPTOS("DNOM").Total + l_CONCEPTOS("DPEND").Total + mPAGAGUI) * mTRABAJADOR.SueldoDiario
            End If
            l_CONCEPTOS("AGUI").Total = mPAGOAGUI
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Accrues vacation pay like AGUI, but uses the table's dias_vacaciones and writes PVAC; a
    ''' missing table row gives 0.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim l_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim l_TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim l_PERIODO As CLS_PERIODO = mPERIODO
            Dim mDAYSIN As Integer = Date.DaysInMonth(Year(l_PERIODO.FechaInicial), Month(l_PERIODO.FechaInicial))
            Dim mPAGAGUI As Integer = 0
            If mDAYSIN = 31 And Mid(l_PERIODO.Categoria, 1, 1) = "Q" And l_PERIODO.IsMesFin = True And Mid(l_TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then mPAGAGUI = 1
            Dim mANTIG As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim mPAGOVAC As Double
            Dim idr() = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIG & "'")
            If idr.Length > 0 Then
                Dim rx = idr(0)
                mPAGOVAC = (CInt(rx("dias_vacaciones")) / 365) * (l_CONCEPTOS("DNOM").Total + l_CONCEPTOS("DPEND").Total + mPAGAGUI) * mTRABAJADOR.SueldoDiario
            End If

            l_CONCEPTOS("PVAC").Total = mPAGOVAC
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation premium: accrued vacation pay scaled by porcentaje_prima. For example, 12 days,
    ''' 25%, 15 counted days and a daily wage of 300 give about 36.99. No extra day is added here.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim l_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mANTIG As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim mPAGOAGUI As Double
            Dim idr() = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIG & "'")
            If idr.Length > 0 Then
                Dim rx = idr(0)
                ' Assigned to Integer, so a fractional dias_vacaciones is rounded before the
                ' division.
                Dim mDVAC As Integer = rx("dias_vacaciones")
                Dim mPVAC As Double = rx("porcentaje_prima")
                mPAGOAGUI = (mDVAC / 365) * (l_CONCEPTOS("DNOM").Total + l_CONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario * (mPVAC / 100)
            End If

            l_CONCEPTOS("PROPV").Total = mPAGOAGUI
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same shape as c_PINFP_PROVISION_INFONAVIT_ at 2%, including the extra-day rule and the DAUS
    ''' deduction.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim l_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim l_TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim l_PERIODO As CLS_PERIODO = mPERIODO
            Dim mDAYSIN As Integer = Date.DaysInMonth(Year(l_PERIODO.FechaInicial), Month(l_PERIODO.FechaInicial))
            Dim mPAGAGUI As Integer = 0
            If mDAYSIN = 31 And Mid(l_PERIODO.Categoria, 1, 1) = "Q" And l_PERIODO.IsMesFin = True And Mid(l_TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then mPAGAGUI = 1

            Dim mDAUS As Integer = l_CONCEPTOS("DAUS").Total
            Dim mSAR As Double = mTRABAJADOR.SueldoIntegrado * (l_PERIODO.Dias + mPAGAGUI - mDAUS) * (2 / 100)
            l_CONCEPTOS("SAR").Total = mSAR

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets AYDE to a fixed 210 only for an active worker of type "SAB" whose company and branch
    ''' codes match both constants. For any other worker, AYDE keeps its previous Total.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim l_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim l_TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            If l_TRABAJADOR.Activo AndAlso l_TRABAJADOR.TipoTrabajador.Trim = "SAB" AndAlso (l_TRABAJADOR.ClaveCompania.Trim = "003" And l_TRABAJADOR.ClaveSucursal.Trim = "043") Then
                l_CONCEPTOS("AYDE").Total = 210
            End If

        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Totals perceptions. PERC sums every type-"P" concept marked Totaliza, and NOGR sums type-"P"
    ''' concepts of class "AJUSTE"; one concept can feed both.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            ' Zeroing first makes repeated calls recompute rather than accumulate. The sums read
            ' current Totals, so they reflect only concepts computed before this call.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            Dim rcOBJ As CLS_CONCEPTO

            For Each rcOBJ In mCONCEPTOS
                If rcOBJ.TipoConcepto.Trim = "P" And rcOBJ.Totaliza = True Then
                    mCONCEPTOS("PERC").Total += rcOBJ.Total
                End If
                If rcOBJ.TipoConcepto.Trim = "P" And rcOBJ.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += rcOBJ.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

End Class
