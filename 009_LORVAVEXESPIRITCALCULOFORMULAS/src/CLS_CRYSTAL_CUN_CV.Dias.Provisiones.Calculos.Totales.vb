' Calculates a worker's payroll day counts (days in force, seventh day, absences, leave, rest,
' incapacity) and the employer provisions built on them (social security, housing fund, year-end
' bonus, vacations, vacation premium, SAR), plus a fixed sports allowance and the perceptions
' total. Every method takes the worker, the period and the concept collection and writes its
' result into the Total of one or more concepts keyed by short codes. Later formulas read Totals
' stored by earlier ones (DVIG, DAUS, DINCAP, DNOM, DPEND), so the calling order decides the
' result. Rates come from gPARAMS02 and the shared tables dbPORCIMSS, gdtREgPATRONALES and
' dbTIPOSINTEGRACION. Exceptions are caught and shown in a message box, leaving the Total
' unchanged.
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports LorvavexESPIRITDll
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_CRYSTAL_CUN_CV
    Implements I_FORMULARIO
    ''' <summary>
    ''' Sets DVIG to the days the worker is in force for the period. It starts from the worker's
    ''' worked days and subtracts the DVAC, DIASC and DPXP totals. For example, 15 worked days with
    ''' DVAC 2 and DIASC 1 give DVIG 12.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vcTRABAJADOR As CLS_TRABAJADORc
        Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim vPERIODO As CLS_PERIODO
        Dim vDE, vDS As Double
        vDE = 0
        vDS = 0
        Try
            vcTRABAJADOR = mTRABAJADOR
            vPERIODO = mPERIODO
            vCONCEPTOS = mCONCEPTOS
            ' A captured DVIG takes Cap1 as it stands and skips the recalculation and the zero
            ' floor below.
            If vCONCEPTOS("DVIG").Capturado Then
                vCONCEPTOS("DVIG").Total = vCONCEPTOS("DVIG").Cap1
                Exit Try
            End If
            vDE = vCONCEPTOS("DVAC").Total + vCONCEPTOS("DIASC").Total + vCONCEPTOS("DPXP").Total
            ' vDS sums five absence totals. It is only used to decide the quincena override below.
            vDS = vCONCEPTOS("DIASF").Total + vCONCEPTOS("DIASO").Total + vCONCEPTOS("DIASP").Total + vCONCEPTOS("DIASR").Total + vCONCEPTOS("DIASS").Total
            vCONCEPTOS("DVIG").Total = vcTRABAJADOR.DiasTrabajados - vDE
            If gPARAMS02.PagoVigencia = "NO" Then
                ' With PagoVigencia "NO", a period whose category starts with "Q" and whose
                ' absences exceed the worked days pays the full worked days instead of the net
                ' figure.
                If Mid(vPERIODO.Categoria, 1, 1) = "Q" And vDS > vcTRABAJADOR.DiasTrabajados Then
                    vCONCEPTOS("DVIG").Total = vcTRABAJADOR.DiasTrabajados
                End If
            End If
            ' The subtraction can go below zero when the excluded days outnumber the worked days,
            ' so the result is floored at 0.
            If vCONCEPTOS("DVIG").Total < 0 Then vCONCEPTOS("DVIG").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & vcTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Derives SEPD from the DNOM and DVIG totals, so DVIG must already be computed. It also sets a
    ''' preliminary DAUS, which a later call to c_DAUS_DiasAusentismos overwrites if it runs
    ''' afterwards.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vcTRABAJADOR As CLS_TRABAJADORc

        Try
            vcTRABAJADOR = mTRABAJADOR

            With mPERIODO
                With mCONCEPTOS
                    ' Cap1 holds one sixth of the nomina days and Total one sixth of the days in
                    ' force. For example, DVIG 12 gives SEPD 2.
                    .Item("SEPD").Cap1 = .Item("DNOM").Total / 6
                    .Item("SEPD").Total = .Item("DVIG").Total / 6
                    ' A 7-day period gets no separate SEPD: both values are zeroed after being
                    ' computed.
                    If mPERIODO.Dias = 7 Then
                        .Item("SEPD").Cap1 = 0
                        .Item("SEPD").Total = 0
                    End If

                    ' With PagoVigencia "NO", DAUS becomes the sum of eight absence and incapacity
                    ' totals; any other setting fixes it at 7.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                    Else
                        .Item("DAUS").Total = 7
                    End If
                End With
            End With 'mPERIODO

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & vcTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets DAUS to the period's absence days. A nonzero Cap1 or a captured flag wins; otherwise
    ''' the worker's DiasAusentismo is used. This replaces whatever c_SEPD_SeptimoDia wrote into
    ''' DAUS.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim vcTRABAJADOR As CLS_TRABAJADORc
        Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            vcTRABAJADOR = mTRABAJADOR
            vCONCEPTOS = mCONCEPTOS

            If (vCONCEPTOS("DAUS").Cap1 <> 0) Or vCONCEPTOS("DAUS").Capturado Then
                vCONCEPTOS("DAUS").Total = vCONCEPTOS("DAUS").Cap1
            Else
                vCONCEPTOS("DAUS").Total = vcTRABAJADOR.DiasAusentismo
            End If


        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the worker's special-permission absences inside the period and stores the count in
    ''' DPE.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim vcTRABAJADOR As CLS_TRABAJADORc
        Dim vPERIODO As CLS_PERIODO
        Dim vTABLA As DataTable
        Dim vSTR_SQL As String
        Dim vDAUS As Integer
        Try
            vcTRABAJADOR = mTRABAJADOR
            vCONCEPTOS = mCONCEPTOS
            vPERIODO = mPERIODO
            vTABLA = vcTRABAJADOR.GetAusentismos
            ' When the worker has no absence table, vDAUS keeps its default of 0, so DPE becomes
            ' 0.
            If Not vTABLA Is Nothing Then
                ' The DataTable filter uses #MM/dd/yyyy# date literals, and both period bounds are
                ' inclusive. Only rows whose type is 'PE' count.
                vSTR_SQL = "(fecha_ausentismo>=#" & Format(vPERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(vPERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                ' Each matching row counts as one day, so two rows on the same date count twice.
                vDAUS = vTABLA.Select(vSTR_SQL).Length
            End If
            vCONCEPTOS("DPE").Total = vDAUS

        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies the worker's rest days into DDESC without any capture override.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            mCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DINCAP the same way DAUS is set: a nonzero or captured Cap1 wins, otherwise the
    ''' worker's DiasIncapacidad is used.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            vCONCEPTOS = mCONCEPTOS
            If (vCONCEPTOS("DINCAP").Cap1 <> 0) Or vCONCEPTOS("DINCAP").Capturado Then
                vCONCEPTOS("DINCAP").Total = vCONCEPTOS("DINCAP").Cap1
            Else
                vCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the employer social-security provision PIMSP as the sum of eight terms, each a daily
    ''' base times a day count times a rate. It also stores two of those terms separately in PROIV
    ''' and PROCV. It reads DAUS, DINCAP, DNOM and DPEND, so those must be computed first.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vPERIODO As CLS_PERIODO
        Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim vSALDO As Double
        Dim vTopeSMDF_Diario As Double
        Dim vTopeSMDF_Bimestral As Double
        Dim vTopeUMA_Bimestral As Double

        Dim vTRABAJADORES As DataRow()
        Dim vREGISTRO As DataRow

        Dim vPORC_CFP As Double
        Dim vPORC_CPP As Double
        Dim vPORC_PDP As Double
        Dim vPORC_CRPP As Double
        Dim vPORC_CVP As Double
        Dim vPORC_IVP As Double
        Dim vPORC_GUARDERIAP As Double
        Dim vPORC_IVST As Double
        Dim vAPINF As Double

        Dim vCARGO_FIJO As Double
        Dim vCARGO_PATRON As Double
        Dim vINVALIDEZ_VIDA_PATRON As Double
        Dim vGUARDERIAS_PATRON As Double
        Dim vCESANTIA_PATRON As Double
        Dim vCV_PATRON As Double
        Dim vRETIRO As Double
        Dim vDIAS_2BIMESTRES As Integer
        Dim vPORC_RIESGO As Double
        Dim vCASTIGO As Integer
        Dim vDIASV As Integer

        Dim vPRIMA_PROCV As Double

        Dim vPROVISION_INFONAVIT As Double

        Try
            vPERIODO = mPERIODO
            vCONCEPTOS = mCONCEPTOS
            vSALDO = 0

            ' The daily cap is the UMA when the PIMSP concept is flagged AplicaUma "SI", otherwise
            ' the minimum wage. The two derived limits are 25 and 3 times that daily value.
            vTopeSMDF_Diario = If(vCONCEPTOS("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            vTopeSMDF_Bimestral = vTopeSMDF_Diario * 25
            vTopeUMA_Bimestral = vTopeSMDF_Diario * 3

            vDIAS_2BIMESTRES = DateTime.DaysInMonth(Year(vPERIODO.FechaInicial), Month(vPERIODO.FechaInicial))
            vCASTIGO = 0
            ' Takes the most recent rate row dated no later than now. If no row qualifies, every
            ' percentage stays 0 and every term below comes out 0.
            vTRABAJADORES = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            If vTRABAJADORES.Length > 0 Then
                vREGISTRO = vTRABAJADORES(0)
                vPORC_CFP = vREGISTRO.Item("cfp")
                vPORC_CPP = vREGISTRO.Item("cpp")
                vPORC_PDP = vREGISTRO.Item("pdp")
                vPORC_CRPP = vREGISTRO.Item("crpp")
                vPORC_IVP = vREGISTRO.Item("ivp")
                vPORC_GUARDERIAP = vREGISTRO.Item("guard")
                vPORC_IVST = vREGISTRO.Item("ivst")
                ' Only retiro, cvp and APINF fall back to 0 on a null. The other columns are
                ' assigned directly.
                vRETIRO = If(Not IsDBNull(vREGISTRO.Item("retiro")), vREGISTRO.Item("retiro"), 0)
                vPORC_CVP = If(Not IsDBNull(vREGISTRO.Item("cvp")), vREGISTRO.Item("cvp"), 0)
                vAPINF = If(Not IsDBNull(vREGISTRO.Item("APINF")), vREGISTRO.Item("APINF"), 0)

            End If
            ' vDIASV is the absence days other than incapacity. For example, DAUS 3 and DINCAP 1
            ' give vDIASV 2.
            vDIASV = vCONCEPTOS("DAUS").Total - vCONCEPTOS("DINCAP").Total
            ' From here on vDIAS_2BIMESTRES holds the incapacity days, which every term subtracts
            ' from the period days.
            vDIAS_2BIMESTRES = vCONCEPTOS("DINCAP").Total
            ' The risk percentage comes from the first employer-registration row matching the
            ' worker's key; with no match it is 0.
            vTRABAJADORES = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")

            If vTRABAJADORES.Length > 0 Then
                vREGISTRO = vTRABAJADORES(0)
                vPORC_RIESGO = vREGISTRO.Item("RIESGO_TRABAJO")
            Else
                vPORC_RIESGO = 0.0
            End If

            ' vCASTIGO stays 0 in this method. Example: a cap of 100, 15 period days, DINCAP 1 and
            ' cfp 20 give 100 × 14 × 0.20 = 280.
            vCARGO_FIJO = vTopeSMDF_Diario * (vPERIODO.Dias + vCASTIGO - vDIAS_2BIMESTRES) * (vPORC_CFP / 100)

            ' Only the part of the integrated salary above 3 times the daily cap is charged. For
            ' example, salary 400 with a cap of 100 charges 100 per day.
            If mTRABAJADOR.SueldoIntegrado > vTopeUMA_Bimestral Then
                vCARGO_PATRON = (mTRABAJADOR.SueldoIntegrado - vTopeUMA_Bimestral) * (vPERIODO.Dias + vCASTIGO - vDIAS_2BIMESTRES) * (vPORC_CPP / 100)
            Else
                vCARGO_PATRON = 0
            End If
            ' These two terms subtract only incapacity days. The terms from vCV_PATRON onward also
            ' subtract vDIASV. With the example above, they use 14 days and 12 days respectively.
            vINVALIDEZ_VIDA_PATRON = (mTRABAJADOR.SueldoIntegrado * (vPERIODO.Dias + vCASTIGO - vDIAS_2BIMESTRES)) * (vPORC_PDP / 100)
            vCESANTIA_PATRON = (mTRABAJADOR.SueldoIntegrado * (vPERIODO.Dias + vCASTIGO - vDIAS_2BIMESTRES)) * (vPORC_CRPP / 100)
            vCV_PATRON = (mTRABAJADOR.SueldoIntegrado * (vPERIODO.Dias + vCASTIGO - (vDIAS_2BIMESTRES + vDIASV))) * (vPORC_RIESGO / 100)

            ' At or above 25 times the daily cap, the base becomes the cap times the ivst factor
            ' instead of the worker's salary.
            If mTRABAJADOR.SueldoIntegrado >= vTopeSMDF_Bimestral Then
                vPROVISION_INFONAVIT = (vTopeSMDF_Diario * vPORC_IVST) * (vPERIODO.Dias - (vDIAS_2BIMESTRES + vDIASV)) * (vPORC_IVP / 100)
            Else
                vPROVISION_INFONAVIT = (mTRABAJADOR.SueldoIntegrado * (vPERIODO.Dias + vCASTIGO - (vDIAS_2BIMESTRES + vDIASV))) * (vPORC_IVP / 100)
            End If
            vGUARDERIAS_PATRON = (mTRABAJADOR.SueldoIntegrado * (vPERIODO.Dias + vCASTIGO - (vDIAS_2BIMESTRES + vDIASV))) * (vPORC_GUARDERIAP / 100)

            If mTRABAJADOR.SueldoIntegrado >= vTopeSMDF_Bimestral Then
                vPRIMA_PROCV = (vTopeSMDF_Diario * vPORC_IVST) * (vPERIODO.Dias + vCASTIGO - (vDIAS_2BIMESTRES + vDIASV)) * (vPORC_CVP / 100)
                vSALDO = vCONCEPTOS("DNOM").Total - vCONCEPTOS("DPEND").Total + vAPINF / 100
            Else
                vPRIMA_PROCV = (mTRABAJADOR.SueldoIntegrado * (vPERIODO.Dias + vCASTIGO - (vDIAS_2BIMESTRES + vDIASV))) * (vPORC_CVP / 100)
                vSALDO = mTRABAJADOR.SueldoIntegrado - vCONCEPTOS("DNOM").Total - vCONCEPTOS("DPEND").Total + vAPINF / 100
            End If
            vCONCEPTOS("PROIV").Total = vPROVISION_INFONAVIT
            vCONCEPTOS("PROCV").Total = vPRIMA_PROCV
            ' PIMSP includes PROIV and PROCV, so those amounts are counted both on their own and
            ' inside this total.
            vCONCEPTOS("PIMSP").Total = vCARGO_FIJO + vCARGO_PATRON + vINVALIDEZ_VIDA_PATRON + vCESANTIA_PATRON + vCV_PATRON + vPROVISION_INFONAVIT + vGUARDERIAS_PATRON + vPRIMA_PROCV

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets PINFP to 5% of the integrated salary over the period days, less DAUS, plus one extra
    ''' day in the case below.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vcTRABAJADOR As CLS_TRABAJADORc
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim vPERIODO As CLS_PERIODO
            Dim vCASTIGO As Integer
            Dim vDAUS As Integer
            Dim vDIAS_2BIMESTRES As Integer
            vcTRABAJADOR = mTRABAJADOR
            vCONCEPTOS = mCONCEPTOS
            vPERIODO = mPERIODO
            vDIAS_2BIMESTRES = DateTime.DaysInMonth(Year(vPERIODO.FechaInicial), Month(vPERIODO.FechaInicial))
            vCASTIGO = 0
            ' One extra day is added only when all five conditions hold: the start month has 31
            ' days, the category starts with "Q", the period ends the month, the worker type
            ' starts with "C" and PagoConfianza is set. The same test recurs in the aguinaldo,
            ' vacation and SAR methods.
            If vDIAS_2BIMESTRES = 31 And Mid(vPERIODO.Categoria, 1, 1) = "Q" And vPERIODO.IsMesFin And Mid(vcTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then
                If gPARAMS02.PagoConfianza Then
                    vCASTIGO = 1
                End If
            End If

            vDAUS = vCONCEPTOS("DAUS").Total
            ' Example: salary 300, 15 days, one extra day and DAUS 2 give 300 × 14 × 0.05 = 210.
            vCONCEPTOS("PINFP").Total = vcTRABAJADOR.SueldoIntegrado * (vPERIODO.Dias + vCASTIGO - vDAUS) * 0.05
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Accrues the year-end bonus into PROAG as the bonus days per 365 times the paid days (DNOM +
    ''' DPEND) times the daily salary.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim vTABLA As DataRow()
            Dim vPROAG As Double
            Dim vANTIGUEDAD As Integer

            vCONCEPTOS = mCONCEPTOS
            ' DateDiff with DateInterval.Year counts calendar-year boundaries crossed, not whole
            ' years served. The other provision methods use AniosCumplidos instead, so the two can
            ' select different table rows.
            vANTIGUEDAD = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' The seniority is matched as text against the antiguedad column. With no matching
            ' row, vPROAG stays 0 and PROAG is set to 0.
            vTABLA = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & vANTIGUEDAD & "'")
            If vTABLA.Length > 0 Then
                ' Example: 15 bonus days, DNOM 15, DPEND 0 and daily salary 200 give 15 / 365 × 15
                ' × 200 ≈ 123.29.
                vPROAG = CInt(vTABLA(0).Item("dias_aguinaldo")) / 365 * (vCONCEPTOS("DNOM").Total + vCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            vCONCEPTOS("PROAG").Total = vPROAG

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same accrual as c_PROAG_PROVISION_AGUINALDO_, with two differences: the paid days include
    ''' the extra month-end day, and seniority comes from AniosCumplidos. The result is written to
    ''' AGUI.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim vcTRABAJADOR As CLS_TRABAJADORc
            Dim vPERIODO As CLS_PERIODO
            Dim vTABLA As DataRow()
            Dim vPROAG As Double
            Dim vANTIGUEDAD As Integer
            Dim vCASTIGO As Integer
            Dim vDIAS_2BIMESTRES As Integer
            vCONCEPTOS = mCONCEPTOS
            vcTRABAJADOR = mTRABAJADOR
            vPERIODO = mPERIODO
            vDIAS_2BIMESTRES = DateTime.DaysInMonth(Year(vPERIODO.FechaInicial), Month(vPERIODO.FechaInicial))
            vCASTIGO = 0
            If vDIAS_2BIMESTRES = 31 And Mid(vPERIODO.Categoria, 1, 1) = "Q" And vPERIODO.IsMesFin And Mid(vcTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then
                If gPARAMS02.PagoConfianza Then
                    vCASTIGO = 1
                End If
            End If
            vANTIGUEDAD = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            vTABLA = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & vANTIGUEDAD & "'")
            If vTABLA.Length > 0 Then
                vPROAG = CInt(vTABLA(0).Item("dias_aguinaldo")) / 365 * (vCONCEPTOS("DNOM").Total + vCONCEPTOS("DPEND").Total + vCASTIGO) * mTRABAJADOR.SueldoDiario
            End If

            vCONCEPTOS("AGUI").Total = vPROAG

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Accrues vacation days into PVAC with the same formula and extra-day rule as AGUI, reading
    ''' dias_vacaciones instead of dias_aguinaldo.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim vcTRABAJADOR As CLS_TRABAJADORc
            Dim vPERIODO As CLS_PERIODO
            Dim vTABLA As DataRow()
            Dim vPROAG As Double
            Dim vANTIGUEDAD As Integer
            Dim vCASTIGO As Integer
            Dim vDIAS_2BIMESTRES As Integer
            vCONCEPTOS = mCONCEPTOS
            vcTRABAJADOR = mTRABAJADOR
            vPERIODO = mPERIODO
            vDIAS_2BIMESTRES = DateTime.DaysInMonth(Year(vPERIODO.FechaInicial), Month(vPERIODO.FechaInicial))
            vCASTIGO = 0
            If vDIAS_2BIMESTRES = 31 And Mid(vPERIODO.Categoria, 1, 1) = "Q" And vPERIODO.IsMesFin And Mid(vcTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then
                If gPARAMS02.PagoConfianza Then
                    vCASTIGO = 1
                End If
            End If
            vANTIGUEDAD = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            vTABLA = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & vANTIGUEDAD & "'")
            If vTABLA.Length > 0 Then
                vPROAG = CInt(vTABLA(0).Item("dias_vacaciones")) / 365 * (vCONCEPTOS("DNOM").Total + vCONCEPTOS("DPEND").Total + vCASTIGO) * mTRABAJADOR.SueldoDiario
            End If

            vCONCEPTOS("PVAC").Total = vPROAG

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Accrues the vacation premium into PROPV. It applies the row's porcentaje_prima to the
    ''' vacation accrual, without the extra month-end day.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim vTABLA As DataRow()
            Dim vPROAG As Double
            Dim vANTIGUEDAD As Integer
            Dim vDIAS_VACACIONES As Integer
            Dim vPORC_PRIMA As Double

            vCONCEPTOS = mCONCEPTOS
            vANTIGUEDAD = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            vTABLA = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & vANTIGUEDAD & "'")
            If vTABLA.Length > 0 Then
                vDIAS_VACACIONES = vTABLA(0).Item("dias_vacaciones")
                vPORC_PRIMA = vTABLA(0).Item("porcentaje_prima")
                ' Example: 12 vacation days, 15 paid days, daily salary 200 and a premium of 25
                ' give 12 / 365 × 15 × 200 × 0.25 ≈ 24.66.
                vPROAG = vDIAS_VACACIONES / 365 * (vCONCEPTOS("DNOM").Total + vCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario * (vPORC_PRIMA / 100)
            End If

            vCONCEPTOS("PROPV").Total = vPROAG

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets SAR to 2% of the integrated salary over the period days less DAUS, plus the extra
    ''' month-end day when it applies. For example, salary 300, 15 days and no absences give 90.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vPERIODO As CLS_PERIODO
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim vSAR As Double
            Dim vDAUS As Integer
            Dim vDIAS_2BIMESTRES As Integer
            Dim vCASTIGO As Integer
            Dim vcTRABAJADOR As CLS_TRABAJADORc
            vCONCEPTOS = mCONCEPTOS
            vcTRABAJADOR = mTRABAJADOR
            vPERIODO = mPERIODO
            vDIAS_2BIMESTRES = DateTime.DaysInMonth(Year(vPERIODO.FechaInicial), Month(vPERIODO.FechaInicial))
            vCASTIGO = 0
            If vDIAS_2BIMESTRES = 31 And Mid(vPERIODO.Categoria, 1, 1) = "Q" And vPERIODO.IsMesFin And Mid(vcTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then
                If gPARAMS02.PagoConfianza Then
                    vCASTIGO = 1
                End If
            End If
            vDAUS = vCONCEPTOS("DAUS").Total
            vSAR = mTRABAJADOR.SueldoIntegrado * (vPERIODO.Dias + vCASTIGO - (vDAUS)) * 0.02
            vCONCEPTOS("SAR").Total = vSAR

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Assigns a fixed 210 to AYDE only for an active worker of type "SAB" at company "003" and
    ''' branch "043". In every other case AYDE keeps its existing Total.
    ''' </summary>
    Public Function c_AYDE_Deportes_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vcTRABAJADOR As CLS_TRABAJADORc
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            vCONCEPTOS = mCONCEPTOS
            vcTRABAJADOR = mTRABAJADOR

            If vcTRABAJADOR.Activo Then
                If vcTRABAJADOR.TipoTrabajador.Trim = "SAB" Then
                    If vcTRABAJADOR.ClaveCompania.Trim = "003" And vcTRABAJADOR.ClaveSucursal.Trim = "043" Then
                        vCONCEPTOS("AYDE").Total = 210
                    End If
                End If


            End If
        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds PERC and NOGR from scratch by walking every concept, so it has to run after the
    ''' perception concepts are computed.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTO As CLS_CONCEPTO
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            For Each vCONCEPTO In mCONCEPTOS
                ' Type "P" concepts flagged Totaliza add to PERC. Type "P" concepts of class
                ' "AJUSTE" add to NOGR. A concept meeting both tests is counted in both.
                If vCONCEPTO.TipoConcepto.Trim = "P" And vCONCEPTO.Totaliza Then
                    mCONCEPTOS("PERC").Total += vCONCEPTO.Total
                End If
                If vCONCEPTO.TipoConcepto.Trim = "P" And vCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += vCONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

End Class
