' Computes one worker's payroll concepts for the SELTERA formulas: day counts (vacation, paternity
' leave, worked, absence, special leave, rest, disability), the exempt and taxable split of
' concept 49, and the employer provisions (IMSS, INFONAVIT, aguinaldo, vacation, vacation premium,
' SAR). Each method returns no value and only reads and writes Total, and sometimes Cap1, on
' entries of the shared concept collection, keyed by short codes. Later formulas read totals that
' earlier ones wrote, so DVAC and DPXP must be set before DVIG, and the day counts before concept
' 49 and the provisions. Day counts come from a manual capture, from properties of the worker
' object, or from rows of global DataTables filtered with DataTable.Select. Each method catches
' its own exceptions and shows them in a MessageBox, which leaves any totals already written in
' place.
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_SELTERA : Implements I_FORMULARIO

#Region "FORMULAS SELTERA"
    ''' <summary>
    ''' Adds every concept listed in gPARAMS02.ConceptosPrevisionSocial onto concept 49, then splits
    ''' it into an exempt part, capped at a daily base times paid days, and a taxable remainder.
    ''' EXEN, PGR1 and 49 are increased with += rather than reset, so they keep whatever they held
    ''' before the call.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Excento
            With mCONCEPTOS
                Dim mTOPE As Double
                Dim mCONCEPTO As Object
                Dim mVALOR As Double
                Dim mDias As Integer
                ' Paid days are DVIG + DVAC + DPEND, so these three must already be computed. For
                ' example, 12 + 3 + 0 = 15.
                mDias = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total
                ' The daily base is UMA_Diario only when AplicaUma is exactly "SI"; otherwise it
                ' is SalarioMinimoDf. With a base of 100 and 15 days the cap is 1500. IIf
                ' evaluates both branches.
                mVALOR = IIf(.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * mDias
                ' Going through Decimal.Truncate drops the fraction toward zero, so a cap of
                ' 1500.75 becomes 1500.
                mVALOR = System.Convert.ToDouble(Decimal.Truncate(CDec(mVALOR)))
                Dim mSUMA As Double = 0
                For Each mCONCEPTO In gPARAMS02.ConceptosPrevisionSocial
                    mSUMA += .Item(mCONCEPTO).Total
                Next
                .Item("49").Total += mSUMA
                ' The exempt amount is the smaller of the total and the cap. A total of 1800
                ' against a cap of 1500 gives 1500 exempt and 300 added to PGR1. A total of 900 is
                ' fully exempt and adds 0 to PGR1.
                mTOPE = IIf(.Item("49").Total <= mVALOR, .Item("49").Total, mVALOR)
                .Item("EX49").Total = mTOPE
                .Item("EXEN").Total += .Item("EX49").Total
                .Item("PGR1").Total += .Item("49").Total - .Item("EX49").Total
                ' Exento and Gravado on concept 49 repeat the same split, so Exento + Gravado
                ' always equals the concept's Total.
                .Item("49").Exento = mTOPE
                .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets the vacation days DVAC. A captured Cap1 overrides the worker's value. When nothing is
    ''' captured, DiasVacaciones is used, but only if it is positive.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'DIAS DE VACACIONES
            With mTRABAJADOR
                With mCONCEPTOS
                    If (.Item("DVAC").Capturado) Then
                        ' A capture of 0 falls into this empty branch, so DVAC.Total keeps
                        ' whatever value it already had instead of being set to 0.
                        If (.Item("DVAC").Cap1 = 0) Then
                        Else
                            .Item("DVAC").Total = .Item("DVAC").Cap1
                        End If
                    Else
                        Dim mDias As Integer = mTRABAJADOR.DiasVacaciones
                        ' If the worker has zero or negative vacation days, DVAC.Total is not
                        ' touched.
                        If (mDias > 0) Then
                            .Item("DVAC").Total = mDias
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function
    'Dias de permiso Paternidad en el Periodo
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDiasPermisoPaternidad As Integer = 0
                        ' A captured value is copied as is. Otherwise the result is the number of
                        ' rows of type 'PP' in gdtAUSENTISMOSc for this worker inside the date
                        ' window.
                        If (mCONCEPTOS.Item("DPXP").Capturado) Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            Dim mSeleccion As String
                            Dim mFechaInicial As DateTime
                            Dim mFechaFinal As DateTime
                            ' A flag of exactly "A" (not trimmed here) selects the period's
                            ' cut-off window instead of its regular dates.
                            If (gPARAMS02.TipoCorteAusentismo = "A") Then
                                mFechaInicial = .FechaCorteInicial
                                mFechaFinal = .FechaCorteFinal
                            Else
                                mFechaInicial = .FechaInicial
                                mFechaFinal = .FechaFinal
                            End If
                            ' If the worker's last movement falls inside the window, counting
                            ' starts there. With a window from the 1st to the 15th and a last
                            ' movement on the 6th, only days 6 to 15 count.
                            If (mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal) Then
                                mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' The dates are embedded as quoted dd/MM/yyyy text, unlike the
                            ' #MM/dd/yyyy# date literals used in c_DPE_DiasPermisoEspecial. The
                            ' worker key is trimmed before matching cve146.
                            mSeleccion = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            mDiasPermisoPaternidad = gdtAUSENTISMOSc.Select(mSeleccion).Length
                            ' The computed count is written to Cap1 as well as to Total.
                            ' c_DVIG_DiasTrabajados later subtracts DPXP.Total.
                            mCONCEPTOS.Item("DPXP").Cap1 = mDiasPermisoPaternidad
                            mCONCEPTOS.Item("DPXP").Total = mDiasPermisoPaternidad
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets the worked days DVIG. A nonzero Cap1 or the Capturado flag makes Cap1 the total.
    ''' Otherwise the total is DiasTrabajados minus vacation and paternity days, so
    ''' c_DIAS_DiasVacaciones and c_DPXP_DiasPermisoPaternidad must run first. For example, 15 − (3
    ''' + 2) = 10.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR    'Tabla De Empleados
                With mCONCEPTOS
                    '1 Dias De Vigencia
                    If (.Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado) Then
                        .Item("DVIG").Total = .Item("DVIG").Cap1
                    Else
                        .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - (.Item("DVAC").Total + .Item("DPXP").Total)
                    End If
                    ' A negative result is clamped to 0. For example, 15 − (12 + 5) = −2 becomes
                    ' 0.
                    If (.Item("DVIG").Total < 0) Then .Item("DVIG").Total = 0
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR    'Tabla De Empleados
                With mCONCEPTOS
                    ' As with DVIG, a nonzero Cap1 wins even when Capturado is false. Otherwise
                    ' the worker's DiasAusentismo is used. Later, the provisions subtract
                    ' DAUS.Total from the period days.
                    If (.Item("DAUS").Cap1 <> 0 Or .Item("DAUS").Capturado) Then
                        .Item("DAUS").Total = .Item("DAUS").Cap1
                    Else
                        .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts the 'PE' rows in the worker's own absence table that fall within the regular period
    ''' dates. It uses neither the cut-off window nor the last-movement adjustment, and it has no
    ''' capture override.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(mTRABAJADOR As CLS_TRABAJADORc,
                                              mPERIODO As CLS_PERIODO,
                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              mANUALES As CLS_COLLECTION_CONCEPTOS,
                                              mSALDOS As CLS_SALDOS_COLLECTION,
                                              mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        System.Diagnostics.Debug.WriteLine("FechaInicial : " & mPERIODO.FechaInicial & _
                                        "   FechaFinal : " & mPERIODO.FechaFinal)
                        Dim drsAusentismos As DataTable = mTRABAJADOR.GetAusentismos
                        Dim DiasPermisoSindical As Integer
                        ' If GetAusentismos returns Nothing, the count stays at its default of 0
                        ' and DPE.Total is still overwritten with 0.
                        If Not drsAusentismos Is Nothing Then
                            Dim mSeleccion As String
                            ' Here the dates are #MM/dd/yyyy# date literals, which
                            ' DataTable.Select parses as dates whatever the current culture.
                            mSeleccion = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"

                            DiasPermisoSindical = drsAusentismos.Select(mSeleccion).Length
                        End If
                        ' Debug.WriteLine is only compiled into debug builds, so this trace has no
                        ' effect on release builds.
                        System.Diagnostics.Debug.WriteLine("FechaInicial : " & mPERIODO.FechaInicial & "   FechaFinal : " & mPERIODO.FechaFinal & "  total: " & DiasPermisoSindical)
                        mCONCEPTOS.Item("DPE").Total = DiasPermisoSindical
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR    'Tabla De Empleados
                With mCONCEPTOS
                    ' Rest days are copied straight from the worker, with no manual capture check.
                    .Item("DDESC").Total = mTRABAJADOR.DiasDescanso
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets the disability days DINCAP. A captured Cap1 wins. Otherwise, days are counted only when
    ''' PagoVigencia, trimmed, is "NO". With any other setting DINCAP.Total keeps its prior value.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDiasIncapacidad As Integer = 0
                        If (mCONCEPTOS.Item("DINCAP").Capturado) Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        ElseIf gPARAMS02.PagoVigencia.Trim = "NO" Then
                            Dim mSeleccion As String
                            Dim mFechaInicial As DateTime
                            Dim mFechaFinal As DateTime
                            ' Unlike the paternity formula, this flag is trimmed before it is
                            ' compared with "A".
                            If (gPARAMS02.TipoCorteIncapacidades.Trim = "A") Then
                                mFechaInicial = .FechaCorteInicial
                                mFechaFinal = .FechaCorteFinal
                            Else
                                mFechaInicial = .FechaInicial
                                mFechaFinal = .FechaFinal
                            End If
                            ' The same last-movement rule applies as for paternity leave: a
                            ' movement inside the window moves the window's start to that date.
                            If (mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal) Then
                                mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            mSeleccion = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='I')"
                            mDiasIncapacidad = gdtINCAPACIDADES.Select(mSeleccion).Length
                            ' For payroll type "1" the count is capped at six days. For example, 9
                            ' matching rows give 6.
                            If (mTRABAJADOR.ClaveTipoNomina.Trim = "1") And (mDiasIncapacidad > 6) Then mDiasIncapacidad = 6
                            ' Cap1 is overwritten with the computed count, so it no longer holds a
                            ' manual value afterwards.
                            mCONCEPTOS.Item("DINCAP").Cap1 = mDiasIncapacidad
                            mCONCEPTOS.Item("DINCAP").Total = mDiasIncapacidad
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds eight employer contribution components over the period's days. Disability days
    ''' (DINCAP), and for some components absence days (DAUS), are subtracted from the days. PROIV
    ''' and PROCV also receive two of the components separately.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'PROVISION DE IMSS
            With mPERIODO
                With mCONCEPTOS
                    ' The base is the UMA or the minimum wage, chosen by the PIMSP concept's
                    ' AplicaUma flag. Both thresholds below are multiples of this base.
                    Dim mSalarioMinimo As Double = IIf(.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' With a base of 100, the thresholds are 2500 (25 times) and 300 (3 times).
                    Dim mSalario25SalMin As Double = mSalarioMinimo * 25
                    Dim mSalario3SalMin As Double = mSalarioMinimo * 3

                    'Buscamos la inf de Porcentajes y Retiro en la Tabla del IMSS
                    Dim mPROS As DataRow()
                    Dim mPRO As DataRow
                    Dim mCFP As Double
                    Dim mCPP As Double
                    Dim mPDP As Double
                    Dim mCRPP As Double
                    Dim mRIESGO As Double
                    Dim mIVP As Double
                    Dim mGUARDERIAS As Double
                    Dim mIVST As Double
                    Dim mPFRP As Double
                    Dim mCVP As Double
                    Dim mAPINF As Double
                    ' Takes the newest rate row dated on or before the period's final date. If
                    ' no row qualifies, every rate stays 0 and the whole provision comes out 0.
                    mPROS = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                    If (mPROS.Length > 0) Then
                        mPRO = mPROS(0)
                        mCFP = mPRO("cfp")
                        mCPP = mPRO("cpp")
                        mPDP = mPRO("pdp")
                        mCRPP = mPRO("crpp")
                        mIVP = mPRO("ivp")
                        mGUARDERIAS = mPRO("guard")
                        mIVST = mPRO("ivst")
                        mPFRP = IIf(Not IsDBNull(mPRO("retiro")), mPRO("retiro"), 0)
                        mCVP = IIf(Not IsDBNull(mPRO("cvp")), mPRO("cvp"), 0)
                        mAPINF = IIf(Not IsDBNull(mPRO("APINF")), mPRO("APINF"), 0)
                    End If

                    Dim mDAUS As Integer = .Item("DAUS").Total
                    Dim mDINCAP As Integer = .Item("DINCAP").Total
                    ' The work-risk rate comes from the first gdtREgPATRONALES row for the worker.
                    ' If there is no row, the rate is 0 and the mGP component is 0.
                    Dim mRIESGOS As DataRow() = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
                    Dim mREG As DataRow

                    If (mRIESGOS.Length > 0) Then
                        mREG = mRIESGOS(0)
                        mRIESGO = mREG("RIESGO_TRABAJO")
                    Else
                        mRIESGO = 0
                    End If
                    ' The fixed quota uses the base, not the worker's salary. With a base of 100,
                    ' 15 days, 1 disability day and cfp 20.4: 100 × 14 × 0.204 = 285.6.
                    Dim mCF As Double = mSalarioMinimo * (mPERIODO.Dias - mDINCAP) * (mCFP / 100)

                    Dim mCP As Double
                    ' Only the salary above 3 times the base is charged. A salary of 450 against a
                    ' threshold of 300, over 14 days at cpp 1.1, gives 150 × 14 × 0.011 = 23.1. At
                    ' or below the threshold the component is 0.
                    If (mTRABAJADOR.SueldoIntegrado > mSalario3SalMin) Then
                        mCP = (mTRABAJADOR.SueldoIntegrado - mSalario3SalMin) * (mPERIODO.Dias - mDINCAP) * (mCPP / 100)
                    Else
                        mCP = 0
                    End If
                    Dim mPD As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - mDINCAP) * (mPDP / 100)
                    Dim mCRP As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - mDINCAP) * (mCRPP / 100)
                    ' From here on, components subtract both disability and absence days. mCF,
                    ' mCP, mPD and mCRP above subtract disability days only.
                    Dim mGP As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (mDINCAP + mDAUS)) * (mRIESGO / 100)
                    Dim mIV As Double
                    ' At or above 25 times the base, the salary is replaced by base × mIVST, taken
                    ' from the rate row. With a base of 100 and mIVST 25, a salary of 3000 is
                    ' computed as 2500.
                    If (mTRABAJADOR.SueldoIntegrado >= mSalario25SalMin) Then
                        mIV = mSalarioMinimo * mIVST * (mPERIODO.Dias - (mDINCAP + mDAUS)) * (mIVP / 100)
                    Else
                        mIV = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (mDINCAP + mDAUS)) * (mIVP / 100)
                    End If
                    Dim mGUAR As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (mDINCAP + mDAUS)) * (mGUARDERIAS / 100)
                    Dim mCVPV As Double
                    ' The same 25-times substitution as for mIV applies to mCVPV.
                    If (mTRABAJADOR.SueldoIntegrado >= mSalario25SalMin) Then
                        mCVPV = mSalarioMinimo * mIVST * (mPERIODO.Dias - (mDINCAP + mDAUS)) * (mCVP / 100)
                    Else
                        mCVPV = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (mDINCAP + mDAUS)) * (mCVP / 100)
                    End If

                    ' mIV and mCVPV are stored under their own concepts and are also part of the
                    ' PIMSP sum, so adding PIMSP to PROIV or PROCV would count them twice.
                    .Item("PROIV").Total = mIV
                    .Item("PROCV").Total = mCVPV
                    .Item("PIMSP").Total = mCF + mCP + mPD + mCRP + mGP + mIV + mGUAR + mCVPV
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'PROVISION DE INFONAVIT
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mDias As Integer = .Item("DAUS").Total
                    ' Five percent of the integrated salary over the period days minus absence
                    ' days, with no disability deduction. For example, 500 × (15 − 1) × 0.05 =
                    ' 350.
                    .Item("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - mDias) * 0.05
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The dias_aguinaldo value from the seniority row is spread over the year and scaled by paid
    ''' days and the daily wage. For example, 15/365 × 15 × 300 = 184.93. If no row matches type and
    ''' seniority, PROAG is 0.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'PROVISION DE AGUINALDO
            With mCONCEPTOS
                ' Completed years plus one. Someone hired in December whose period ends the
                ' next January gets 0 + 1 = 1. The value must match the table's antiguedad text.
                Dim mANOS As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                ' CLAVE_FACTOR is matched against the trimmed worker type, and antiguedad is
                ' compared as quoted text, so the table must hold the year count as text that
                ' matches exactly.
                Dim mFACTORES As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANOS & "'")
                Dim mAGUINALDO As Double
                Dim mREG As DataRow
                If (mFACTORES.Length > 0) Then
                    mREG = mFACTORES(0)
                    mAGUINALDO = (CInt(mREG("dias_aguinaldo")) / 365) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If
                .Item("PROAG").Total = mAGUINALDO
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs the same computation as c_PROAG_PROVISION_AGUINALDO_ but stores the result in AGUI. If
    ''' no row matches, AGUI is 0.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'PROVISION DE AGUINALDO
            With mCONCEPTOS
                ' Same seniority rule as the other provisions: completed years at FechaFinal plus
                ' one.
                Dim mANOS As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim mFACTORES As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANOS & "'")
                Dim mAGUINALDO As Double
                Dim mREG As DataRow
                If (mFACTORES.Length > 0) Then
                    mREG = mFACTORES(0)
                    mAGUINALDO = (CInt(mREG("dias_aguinaldo")) / 365) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If
                .Item("AGUI").Total = mAGUINALDO
            End With
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes dias_vacaciones/365 × paid days × daily wage. For example, 12/365 × 15 × 300 =
    ''' 147.95. If no row matches, PVAC is 0.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'TABLA DE CALCULOS
            'PROVISION DE VACACIONES
            With mCONCEPTOS
                Dim mANOS As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim mFACTORES As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANOS & "'")
                Dim mVACACIONES As Double
                Dim mREG As DataRow
                ' Only the first matching row is used. If duplicate rows exist for the same type
                ' and seniority, the others are ignored.
                If (mFACTORES.Length > 0) Then
                    mREG = mFACTORES(0)
                    mVACACIONES = (CInt(mREG("dias_vacaciones")) / 365) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If
                .Item("PVAC").Total = mVACACIONES
            End With
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Equals the vacation provision multiplied by porcentaje_prima/100. For example, 147.95 ×
    ''' 25/100 = 36.99. If no row matches, PROPV is 0.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Provision de prima de Vacaciones
            With mCONCEPTOS
                Dim mANOS As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim mFACTORES As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANOS & "'")
                Dim mPROV_PRIMA_VACACIONES As Double
                Dim mREG As DataRow
                If (mFACTORES.Length > 0) Then
                    mREG = mFACTORES(0)
                    ' CInt rounds a fractional dias_vacaciones to the nearest integer, with halves
                    ' going to the even number, before the division.
                    Dim mVACACIONES As Integer = CInt(mREG("dias_vacaciones"))
                    Dim mPORC_PRIMAS As Double = CDbl(mREG("porcentaje_prima"))
                    mPROV_PRIMA_VACACIONES = (mVACACIONES / 365) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (mPORC_PRIMAS / 100)
                End If
                .Item("PROPV").Total = mPROV_PRIMA_VACACIONES
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Two percent of the integrated salary over the period days minus absence days. For example,
    ''' 500 × (15 − 1) × 0.02 = 140.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'PROVISION DE SAR
            With mCONCEPTOS
                Dim mSAR As Double
                Dim mDias As Integer = .Item("DAUS").Total
                ' As in the INFONAVIT formula, disability days are not subtracted here, while the
                ' IMSS components do subtract them.
                mSAR = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - mDias) * 0.02
                .Item("SAR").Total = mSAR
            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function
#End Region
End Class
