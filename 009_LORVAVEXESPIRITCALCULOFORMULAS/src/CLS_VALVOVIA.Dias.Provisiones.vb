' Computes a worker's day counts and employer provisions for one period. Everything is read from
' and written to a concept collection keyed by code, through each item's Total and Cap1. Each
' method ending in _R mirrors its counterpart but uses the R-suffixed keys. The day counts (DAUS,
' DINCAP, DDESC and the DIAS* items) must be filled before the seventh-day methods scale and
' rebuild DAUS, and before the IMSS and INFONAVIT provisions read DAUS, DINCAP, DNOM and DPEND.
' None of the functions assigns a return value, and each one catches its own exceptions and shows
' a MessageBox, so a failure can leave some totals written and others untouched.
Imports System.Windows.Forms
Imports MinetraLogic
Partial Public Class CLS_VALVOVIA
    Implements I_FORMULARIO
    ''' <summary>
    ''' Writes the SEPD item from DNOM and DVIG. When PagoVigencia is "NO" and fewer than 7 absence
    ''' days are recorded, it also scales the day-count items and rebuilds DAUS from them.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim seprov
        Dim trabajador As CLS_TRABAJADORc
        With mCONCEPTOS
            Try
                trabajador = mTRABAJADOR
                If gPARAMS02.PagoVigencia = "NO" Then
                    seprov = mCONCEPTOS.Item("DNOM").Total / 6
                Else
                    seprov = mCONCEPTOS.Item("DVIG").Total / 6
                End If
                '-----------------------------------------------------------------------
                .Item("SEPD").Cap1 = mCONCEPTOS.Item("DNOM").Total / 6
                ' Both values are divided by 6, and neither depends on PagoVigencia. With DNOM 12
                ' and DVIG 14, Cap1 is 2 and Total is about 2.333.
                .Item("SEPD").Total = mCONCEPTOS.Item("DVIG").Total / 6
                ' VB's And evaluates both sides, so the DAUS item is read even when PagoVigencia
                ' is not "NO" and must exist in the collection.
                If gPARAMS02.PagoVigencia = "NO" And mCONCEPTOS.Item("DAUS").Total < 7 Then
                    ' A count of at least 1 is multiplied by 1.1666, and anything below 1 becomes
                    ' 0. For example, 3 becomes 3.4998 and 0.5 becomes 0. Calling the method again
                    ' while DAUS is still below 7 would scale the already scaled values a second
                    ' time.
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
                    ' DAUS is rebuilt from seven of the scaled counts plus DINCAP, which is not
                    ' scaled. DIASC, DDESC and DIASX are scaled but left out of the sum. With
                    ' DIASF 3, DINCAP 2 and the rest 0, DAUS becomes 3.4998 + 2 = 5.4998.
                    .Item("DAUS").Total = .Item("DIASF").Total _
                                        + .Item("DINCAP").Total _
                                        + .Item("DIASM").Total _
                                        + .Item("DIAST").Total _
                                        + .Item("DIASO").Total _
                                        + .Item("DIASP").Total _
                                        + .Item("DIASR").Total _
                                        + .Item("DIASS").Total
                End If
            Catch ex As Exception
                ' trabajador is assigned first inside the Try, so the message can show the
                ' worker's Clave for any later failure.
                MessageBox.Show("c_SEPD_SeptimoDia (" & trabajador.Clave.Trim & "): " & ex.Message)
            End Try
        End With
    End Function

#Region "SEPTIMO DIA REAL"
    ''' <summary>
    ''' Same steps as c_SEPD_SeptimoDia on the R-suffixed items, except that DAUSR is set to 7
    ''' whenever the scaling branch is not taken.
    ''' </summary>
    Public Function c_SEPD_R_SeptimoDia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim seprov
        Dim trabajador As CLS_TRABAJADORc
        With mCONCEPTOS
            Try
                trabajador = mTRABAJADOR
                If gPARAMS02.PagoVigencia = "NO" Then
                    seprov = mCONCEPTOS.Item("DNOMR").Total / 6
                Else
                    seprov = mCONCEPTOS.Item("DVIGR").Total / 6
                End If
                '-----------------------------------------------------------------------
                .Item("SEPDR").Cap1 = mCONCEPTOS.Item("DNOMR").Total / 6
                .Item("SEPDR").Total = mCONCEPTOS.Item("DVIGR").Total / 6
                ' The same two-sided And as above applies, so the DAUSR item must exist here too.
                If gPARAMS02.PagoVigencia = "NO" And mCONCEPTOS.Item("DAUSR").Total < 7 Then
                    .Item("DIASFR").Total = IIf(.Item("DIASFR").Total >= 1, .Item("DIASFR").Total * 1.1666, 0)
                    .Item("DIASMR").Total = IIf(.Item("DIASMR").Total >= 1, .Item("DIASMR").Total * 1.1666, 0)
                    .Item("DIASTR").Total = IIf(.Item("DIASTR").Total >= 1, .Item("DIASTR").Total * 1.1666, 0)
                    .Item("DIASOR").Total = IIf(.Item("DIASOR").Total >= 1, .Item("DIASOR").Total * 1.1666, 0)
                    .Item("DIASPR").Total = IIf(.Item("DIASPR").Total >= 1, .Item("DIASPR").Total * 1.1666, 0)
                    .Item("DIASRR").Total = IIf(.Item("DIASRR").Total >= 1, .Item("DIASRR").Total * 1.1666, 0)
                    .Item("DIASSR").Total = IIf(.Item("DIASSR").Total >= 1, .Item("DIASSR").Total * 1.1666, 0)
                    .Item("DIASCR").Total = IIf(.Item("DIASCR").Total >= 1, .Item("DIASCR").Total * 1.1666, 0)
                    .Item("DDESCR").Total = IIf(.Item("DDESCR").Total >= 1, .Item("DDESCR").Total * 1.1666, 0)
                    .Item("DIASXR").Total = IIf(.Item("DIASXR").Total >= 1, .Item("DIASXR").Total * 1.1666, 0)
                    ' Only DINCAPR and the seven scaled DIAS*R counts make up DAUSR, as in the
                    ' nominal version.
                    .Item("DAUSR").Total = .Item("DIASFR").Total _
                                        + .Item("DINCAPR").Total _
                                        + .Item("DIASMR").Total _
                                        + .Item("DIASTR").Total _
                                        + .Item("DIASOR").Total _
                                        + .Item("DIASPR").Total _
                                        + .Item("DIASRR").Total _
                                        + .Item("DIASSR").Total
                Else
                    ' Applies when PagoVigencia is not "NO" or DAUSR is already 7 or more.
                    ' c_PIMSP_R_PROVISION_IMSS_ then subtracts these 7 days, so with 15 period
                    ' days and DINCAPR 0 its day factor is 8.
                    .Item("DAUSR").Total = 7
                End If
            Catch ex As Exception
                MessageBox.Show("c_SEPD_R_SeptimoDia (" & trabajador.Clave.Trim & "): " & ex.Message)
            End Try
        End With
    End Function
#End Region

#Region "DIAS_AUSENTISMOS"
    ''' <summary>
    ''' A manual capture takes precedence over the worker's own DiasAusentismo. Capturado lets an
    ''' explicit 0 win: with Cap1 0 and Capturado True, DAUS is 0 even if the worker has 3 absence
    ''' days.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                If mCONCEPTOS.Item("DAUS").Cap1 <> 0 Or mCONCEPTOS.Item("DAUS").Capturado = True Then
                    mCONCEPTOS.Item("DAUS").Total = mCONCEPTOS.Item("DAUS").Cap1
                Else
                    mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function
#End Region

#Region "DIAS_PERMISO_ESPECIAL"
    ''' <summary>
    ''' Counts the worker's absence rows of type 'PE' whose date falls within the period, both ends
    ''' included, and stores the count in DPE.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                Dim dthAusentismos As DataTable
                dthAusentismos = mTRABAJADOR.GetAusentismos
                Dim Filtro As String
                Dim NumPermisosEspeciales As Integer
                If dthAusentismos IsNot Nothing Then
                    ' Dates inside # in a DataTable expression are read in invariant month/day
                    ' order, which the MM/dd/yyyy format matches. Format drops the time part of
                    ' both period dates.
                    Filtro = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND " & _
                             "(fecha_ausentismo<=#" & Format(mPERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND " & _
                             "(tipo_ausentismo IN ('PE'))"
                    NumPermisosEspeciales = dthAusentismos.Select(Filtro).Length
                End If
                ' If GetAusentismos returns Nothing, the count keeps its default of 0. Each
                ' matching row adds one, so two 'PE' rows on the same date count as 2.
                mCONCEPTOS.Item("DPE").Total = NumPermisosEspeciales
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function
#End Region

#Region "DIAS_PERMISO_ESPECIAL_REAL"
    ''' <summary>
    ''' Uses the same filter and counting as c_DPE_DiasPermisoEspecial, but stores the result in
    ''' DPER.
    ''' </summary>
    Public Function c_DPE_R_DiasPermisoEspecial(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                Dim dthAusentismos As DataTable
                dthAusentismos = mTRABAJADOR.GetAusentismos
                Dim Filtro As String
                Dim NumPermisosEspeciales As Integer
                If dthAusentismos IsNot Nothing Then
                    Filtro = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND " & _
                             "(fecha_ausentismo<=#" & Format(mPERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND " & _
                             "(tipo_ausentismo IN ('PE'))"
                    NumPermisosEspeciales = dthAusentismos.Select(Filtro).Length
                End If
                ' This is the same count as DPE, because the filter does not depend on any
                ' R-suffixed item.
                mCONCEPTOS.Item("DPER").Total = NumPermisosEspeciales
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPE_R_DiasPermisoEspecial : " & ex.Message)
        End Try
    End Function
#End Region

#Region "DIAS_DESCANSO"
    ''' <summary>
    ''' Unlike DAUS and DINCAP, DDESC has no manual-capture override; it always takes the worker's
    ''' DiasDescanso. c_SEPD_SeptimoDia may later scale it.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            mCONCEPTOS.Item("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "DIAS_INCAPACIDAD"
    ''' <summary>
    ''' Follows the same capture-first rule as c_DAUS_DiasAusentismos. A nonzero Cap1 or the
    ''' Capturado flag replaces the worker's DiasIncapacidad.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado = True Then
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

#Region "PROVISION_IMSS"
    ''' <summary>
    ''' Builds the employer IMSS provision as the sum of nine parts. The inputs are the dated rate
    ''' row, the worker's risk rate, SueldoIntegrado and the day counts. PROIV and PROCV are also
    ''' published on their own. DAUS, DINCAP, DNOM and DPEND must already be computed.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    Dim SalarioMinimo As Double = gPARAMS02.SalarioMinimoDf
                    ' Both thresholds are multiples of SalarioMinimoDf. With 100 they are 2500 and
                    ' 300.
                    Dim TresSMMEGDF As Double = SalarioMinimo * 25
                    Dim TresSMM As Double = SalarioMinimo * 3
                    Dim dr As DataRow
                    Dim drl() As DataRow
                    Dim CUOTA_FIJA_PATRONAL As Double
                    Dim CUOTA_PPATRONAL_EXCENTO_3MMGDF As Double
                    Dim CUOTA_PDINERO_EFE_BOT_PATRONAL As Double
                    Dim CUOTA_RETIRO_PATRONAL As Double
                    Dim INVALIDEZ_VIDA_PATRONAL As Double
                    Dim GUARDERIAS_PRESTA_SOCIALES As Double
                    Dim INVALIDEZ_VIDA_TRABAJADOR As Double
                    Dim CESANTIA_VEJEZ_PATRONAL As Double
                    Dim APO_INFONAV As Double
                    ' The newest rate row dated no later than the period's final date is used, so
                    ' recalculating an old period takes the rates of that period. With no row,
                    ' every rate stays 0.
                    drl = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                    If drl.Length > 0 Then
                        dr = drl(0)
                        ' These columns are assigned directly, so a DBNull in any of them throws
                        ' and skips every write below. Only retiro, cvp and APINF fall back to 0.
                        CUOTA_FIJA_PATRONAL = dr("cfp")
                        CUOTA_PPATRONAL_EXCENTO_3MMGDF = dr("cpp")
                        CUOTA_PDINERO_EFE_BOT_PATRONAL = dr("pdp")
                        CUOTA_RETIRO_PATRONAL = dr("crpp")
                        INVALIDEZ_VIDA_PATRONAL = dr("ivp")
                        GUARDERIAS_PRESTA_SOCIALES = dr("guard")
                        INVALIDEZ_VIDA_TRABAJADOR = dr("ivst")
                        Dim RETIRO As Double = CDbl(IIf(Not IsDBNull(dr("retiro")), dr("retiro"), 0))
                        CESANTIA_VEJEZ_PATRONAL = CDbl(IIf(Not IsDBNull(dr("cvp")), dr("cvp"), 0))
                        APO_INFONAV = CDbl(IIf(Not IsDBNull(dr("APINF")), dr("APINF"), 0))
                    End If
                    Dim Prov_IV, Prov_GuarSGuar As Double
                    ' CInt rounds to the nearest integer, with halves going to even. A DAUS of
                    ' 5.4998 left by the seventh-day step becomes 5, and 2.5 becomes 2.
                    Dim IncapacidadesNEgativas As Integer = CInt(mCONCEPTOS.Item("DAUS").Total)
                    Dim DiasInca As Integer = CInt(mCONCEPTOS.Item("DINCAP").Total)
                    Dim RiesgoT As Double
                    ' The first registro row for the worker's Clave supplies the risk rate. If
                    ' there is no row, the rate is 0 and so is provRT.
                    drl = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
                    If drl.Length > 0 Then
                        dr = drl(0)
                        RiesgoT = dr("RIESGO_TRABAJO")
                    Else
                        RiesgoT = 0
                    End If
                    ' The fixed fee is based on the minimum wage, not the salary, and subtracts
                    ' only incapacity days. With 100, 15 days, DINCAP 2 and cfp 20, it is 100 × 13
                    ' × 0.20 = 260.
                    Dim provCuotaFija As Double = SalarioMinimo * (mPERIODO.Dias - (DiasInca)) * (CUOTA_FIJA_PATRONAL / 100)
                    Dim provCuotaPP_3SMM As Double
                    ' Only the part of the salary above the 3× threshold is charged. With
                    ' SueldoIntegrado 450, a threshold of 300, 15 days, no incapacity and cpp 1.1,
                    ' the result is 150 × 15 × 0.011 = 24.75.
                    If mTRABAJADOR.SueldoIntegrado > TresSMM Then
                        provCuotaPP_3SMM = ((mTRABAJADOR.SueldoIntegrado - (TresSMM))) * (mPERIODO.Dias - (DiasInca)) * (CUOTA_PPATRONAL_EXCENTO_3MMGDF / 100)
                    Else
                        provCuotaPP_3SMM = 0
                    End If
                    Dim provCuotaPD_EB As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (DiasInca)) * (CUOTA_PDINERO_EFE_BOT_PATRONAL / 100)

                    Dim provCuotaRP As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (DiasInca)) * (CUOTA_RETIRO_PATRONAL / 100)

                    ' From here on, the day factor subtracts both incapacity and absence days,
                    ' while the three parts above subtract incapacity days only.
                    Dim provRT As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (DiasInca + IncapacidadesNEgativas)) * (RiesgoT / 100)

                    Dim provInvValid As Double

                    ' At or above the 25× threshold, the base becomes SalarioMinimo × ivst instead
                    ' of SueldoIntegrado. The same switch is applied to ProcCV and P_RETIRO below.
                    If mTRABAJADOR.SueldoIntegrado >= TresSMMEGDF Then
                        provInvValid = SalarioMinimo * INVALIDEZ_VIDA_TRABAJADOR * (mPERIODO.Dias - (DiasInca + IncapacidadesNEgativas)) * (INVALIDEZ_VIDA_PATRONAL / 100)
                    Else
                        provInvValid = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (DiasInca + IncapacidadesNEgativas)) * (INVALIDEZ_VIDA_PATRONAL / 100)
                    End If

                    Dim provGuarySP As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (DiasInca + IncapacidadesNEgativas)) * (GUARDERIAS_PRESTA_SOCIALES / 100)

                    Dim ProcCV As Double
                    Dim P_RETIRO As Double
                    If mTRABAJADOR.SueldoIntegrado >= TresSMMEGDF Then
                        ProcCV = SalarioMinimo * INVALIDEZ_VIDA_TRABAJADOR * (mPERIODO.Dias - (DiasInca + IncapacidadesNEgativas)) * (CESANTIA_VEJEZ_PATRONAL / 100)
                        ' P_RETIRO counts DNOM + DPEND days rather than period days minus
                        ' absences, and uses the APINF rate.
                        P_RETIRO = SalarioMinimo * INVALIDEZ_VIDA_TRABAJADOR * (.Item("DNOM").Total + .Item("DPEND").Total) * (APO_INFONAV / 100)
                    Else
                        ProcCV = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (DiasInca + IncapacidadesNEgativas)) * (CESANTIA_VEJEZ_PATRONAL / 100)
                        P_RETIRO = mTRABAJADOR.SueldoIntegrado * (.Item("DNOM").Total + .Item("DPEND").Total) * (APO_INFONAV / 100)
                    End If
                    ' When absences exceed the period days, for example 7 days with DINCAP 4 and
                    ' DAUS 5, the factor is -2, and these parts clamp at 0. P_RETIRO is added
                    ' without this clamp.
                    provInvValid = CDbl(IIf(provInvValid <= 0, 0, provInvValid))
                    ProcCV = CDbl(IIf(ProcCV <= 0, 0, ProcCV))
                    provCuotaFija = CDbl(IIf(provCuotaFija <= 0, 0, provCuotaFija))
                    provCuotaPP_3SMM = CDbl(IIf(provCuotaPP_3SMM <= 0, 0, provCuotaPP_3SMM))
                    provCuotaPD_EB = CDbl(IIf(provCuotaPD_EB <= 0, 0, provCuotaPD_EB))
                    provCuotaRP = CDbl(IIf(provCuotaRP <= 0, 0, provCuotaRP))
                    provRT = CDbl(IIf(provRT <= 0, 0, provRT))
                    provGuarySP = CDbl(IIf(provGuarySP <= 0, 0, provGuarySP))
                    ' PROIV and PROCV are stored separately and are also included in the PIMSP
                    ' total.
                    .Item("PROIV").Total = provInvValid
                    .Item("PROCV").Total = ProcCV
                    .Item("PIMSP").Total = provCuotaFija + provCuotaPP_3SMM + provCuotaPD_EB + provCuotaRP + provRT + provInvValid + provGuarySP + ProcCV + P_RETIRO
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PROVISION_IMSS_REAL"
    ''' <summary>
    ''' Performs the same computation as c_PIMSP_PROVISION_IMSS_, reading DAUSR, DINCAPR, DNOMR and
    ''' DPENDR and writing PROIVR, PROCVR and PIMSPR. If c_SEPD_R_SeptimoDia has run, DAUSR may be
    ''' the forced value 7.
    ''' </summary>
    Public Function c_PIMSP_R_PROVISION_IMSS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    Dim SalarioMinimo As Double = gPARAMS02.SalarioMinimoDf
                    Dim TresSMMEGDF As Double = SalarioMinimo * 25
                    Dim TresSMM As Double = SalarioMinimo * 3
                    Dim dr As DataRow
                    Dim drl() As DataRow
                    Dim CUOTA_FIJA_PATRONAL As Double
                    Dim CUOTA_PPATRONAL_EXCENTO_3MMGDF As Double
                    Dim CUOTA_PDINERO_EFE_BOT_PATRONAL As Double
                    Dim CUOTA_RETIRO_PATRONAL As Double
                    Dim INVALIDEZ_VIDA_PATRONAL As Double
                    Dim GUARDERIAS_PRESTA_SOCIALES As Double
                    Dim INVALIDEZ_VIDA_TRABAJADOR As Double
                    Dim CESANTIA_VEJEZ_PATRONAL As Double
                    Dim APO_INFONAV As Double
                    drl = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                    If drl.Length > 0 Then
                        dr = drl(0)
                        CUOTA_FIJA_PATRONAL = dr("cfp")
                        CUOTA_PPATRONAL_EXCENTO_3MMGDF = dr("cpp")
                        CUOTA_PDINERO_EFE_BOT_PATRONAL = dr("pdp")
                        CUOTA_RETIRO_PATRONAL = dr("crpp")
                        INVALIDEZ_VIDA_PATRONAL = dr("ivp")
                        GUARDERIAS_PRESTA_SOCIALES = dr("guard")
                        INVALIDEZ_VIDA_TRABAJADOR = dr("ivst")
                        Dim RETIRO As Double = CDbl(IIf(Not IsDBNull(dr("retiro")), dr("retiro"), 0))
                        CESANTIA_VEJEZ_PATRONAL = CDbl(IIf(Not IsDBNull(dr("cvp")), dr("cvp"), 0))
                        APO_INFONAV = CDbl(IIf(Not IsDBNull(dr("APINF")), dr("APINF"), 0))
                    End If
                    Dim Prov_IV, Prov_GuarSGuar As Double
                    ' CInt rounds DAUSR exactly as it rounds DAUS in the nominal method.
                    Dim IncapacidadesNEgativas As Integer = CInt(mCONCEPTOS.Item("DAUSR").Total)
                    Dim DiasInca As Integer = CInt(mCONCEPTOS.Item("DINCAPR").Total)
                    Dim RiesgoT As Double
                    drl = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
                    If drl.Length > 0 Then
                        dr = drl(0)
                        RiesgoT = dr("RIESGO_TRABAJO")
                    Else
                        RiesgoT = 0
                    End If
                    Dim provCuotaFija As Double = SalarioMinimo * (mPERIODO.Dias - (DiasInca)) * (CUOTA_FIJA_PATRONAL / 100)
                    Dim provCuotaPP_3SMM As Double
                    If mTRABAJADOR.SueldoIntegrado > TresSMM Then
                        provCuotaPP_3SMM = ((mTRABAJADOR.SueldoIntegrado - (TresSMM))) * (mPERIODO.Dias - (DiasInca)) * (CUOTA_PPATRONAL_EXCENTO_3MMGDF / 100)
                    Else
                        provCuotaPP_3SMM = 0
                    End If
                    Dim provCuotaPD_EB As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (DiasInca)) * (CUOTA_PDINERO_EFE_BOT_PATRONAL / 100)

                    Dim provCuotaRP As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (DiasInca)) * (CUOTA_RETIRO_PATRONAL / 100)

                    Dim provRT As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (DiasInca + IncapacidadesNEgativas)) * (RiesgoT / 100)

                    Dim provInvValid As Double

                    If mTRABAJADOR.SueldoIntegrado >= TresSMMEGDF Then
                        provInvValid = SalarioMinimo * INVALIDEZ_VIDA_TRABAJADOR * (mPERIODO.Dias - (DiasInca + IncapacidadesNEgativas)) * (INVALIDEZ_VIDA_PATRONAL / 100)
                    Else
                        provInvValid = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (DiasInca + IncapacidadesNEgativas)) * (INVALIDEZ_VIDA_PATRONAL / 100)
                    End If

                    Dim provGuarySP As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (DiasInca + IncapacidadesNEgativas)) * (GUARDERIAS_PRESTA_SOCIALES / 100)

                    Dim ProcCV As Double
                    Dim P_RETIRO As Double
                    If mTRABAJADOR.SueldoIntegrado >= TresSMMEGDF Then
                        ProcCV = SalarioMinimo * INVALIDEZ_VIDA_TRABAJADOR * (mPERIODO.Dias - (DiasInca + IncapacidadesNEgativas)) * (CESANTIA_VEJEZ_PATRONAL / 100)
                        Dim PCV_V As Double = mCONCEPTOS.Item("DNOMR").Total
                        Dim RET_V As Double = mCONCEPTOS.Item("DPENDR").Total
                        Dim RES_T As Double = APO_INFONAV / 100
                        ' The result is SalarioMinimo × ivst × (DNOMR + DPENDR) × APINF / 100, the
                        ' same formula as the nominal branch.
                        P_RETIRO = SalarioMinimo * INVALIDEZ_VIDA_TRABAJADOR * (PCV_V + RET_V) * RES_T
                    Else
                        ProcCV = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (DiasInca + IncapacidadesNEgativas)) * (CESANTIA_VEJEZ_PATRONAL / 100)
                        Dim PCV_V As Double = mTRABAJADOR.SueldoIntegrado
                        Dim RET_V As Double = mCONCEPTOS.Item("DNOMR").Total
                        Dim RES_T As Double = mCONCEPTOS.Item("DPENDR").Total
                        Dim PTRO_ As Double = APO_INFONAV / 100
                        ' Here PCV_V holds the salary and RET_V + RES_T the day sum, so the
                        ' product is SueldoIntegrado × (DNOMR + DPENDR) × APINF / 100.
                        P_RETIRO = PCV_V * (RET_V + RES_T) * PTRO_

                    End If


                    ' These parts clamp at 0 as in the nominal method, and P_RETIRO again stays
                    ' unclamped.
                    provInvValid = CDbl(IIf(provInvValid <= 0, 0, provInvValid))
                    ProcCV = CDbl(IIf(ProcCV <= 0, 0, ProcCV))
                    provCuotaFija = CDbl(IIf(provCuotaFija <= 0, 0, provCuotaFija))
                    provCuotaPP_3SMM = CDbl(IIf(provCuotaPP_3SMM <= 0, 0, provCuotaPP_3SMM))
                    provCuotaPD_EB = CDbl(IIf(provCuotaPD_EB <= 0, 0, provCuotaPD_EB))
                    provCuotaRP = CDbl(IIf(provCuotaRP <= 0, 0, provCuotaRP))
                    provRT = CDbl(IIf(provRT <= 0, 0, provRT))
                    provGuarySP = CDbl(IIf(provGuarySP <= 0, 0, provGuarySP))
                    .Item("PROIVR").Total = provInvValid
                    .Item("PROCVR").Total = ProcCV
                    ' The R totals come out equal to the nominal ones whenever the R-suffixed
                    ' inputs equal the nominal ones.
                    .Item("PIMSPR").Total = provCuotaFija + provCuotaPP_3SMM + provCuotaPD_EB + _
                    provCuotaRP + provRT + provInvValid + provGuarySP + ProcCV + P_RETIRO
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_R_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PROVISION_INFONAVIT_"
    ''' <summary>
    ''' Applies a fixed 5% to SueldoIntegrado over the period days minus the rounded DAUS, and
    ''' subtracts no incapacity days. With 400, 15 days and DAUS 1, the result is 400 × 14 × 0.05 =
    ''' 280.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim IncapacidadesNEgativas As Integer = CInt(mCONCEPTOS.Item("DAUS").Total)
                    .Item("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (IncapacidadesNEgativas)) * 0.05
                    ' A negative result, which arises when DAUS exceeds the period days, is stored
                    ' as 0.
                    .Item("PINFP").Total = CDbl(IIf(.Item("PINFP").Total <= 0, 0, .Item("PINFP").Total))
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
#End Region

End Class
