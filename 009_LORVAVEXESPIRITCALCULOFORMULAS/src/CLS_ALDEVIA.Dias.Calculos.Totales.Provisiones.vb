' Computes one worker's payroll concepts for a period: day counts first, then provisions (PIMSP,
' PINFP, PROAG, AGUI, PVAC) and the 49 exemption split, which are built from those days. Every
' method writes its results into the shared concept collection, looked up by key, and never sets a
' return value, so callers read the results from the collection. Order matters. DVIG must be set
' before DAUS and DINCAP subtract captured days from it, and DVIG, DVAC, DPEND, DAUS and DINCAP
' must be final before 49 and the provisions read them. In most day methods a captured value
' (Capturado, Cap1) takes the place of the computed one. An exception stops the method where it
' failed and is only shown in a message box, so concepts not yet written keep their earlier
' values.
Partial Public Class CLS_ALDEVIA : Implements I_FORMULARIO

    ''' <summary>
    ''' Only a captured value is used: Cap1 is copied to Total when Capturado is set, and otherwise
    ''' Total is left as it was.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("DPTU").Capturado Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try

    End Function

    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDIAS As Integer = 0
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            Dim cFALTAS As String
                            Dim mFI As Date, mFF As Date
                            ' The counting window is either the period's cut-off range (setting
                            ' "A") or its normal start and end dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFI = .FechaCorteInicial
                                mFF = .FechaCorteFinal
                            Else
                                mFI = .FechaInicial
                                mFF = .FechaFinal
                            End If

                            ' If the worker's last movement date falls inside the window, counting
                            ' starts there. For example, a window from the 1st to the 15th with a
                            ' last movement on the 8th counts only the 8th through the 15th.
                            If (mTRABAJADOR.FechaUltimoMov >= mFI And mTRABAJADOR.FechaUltimoMov <= mFF) Then
                                mFI = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Rows are matched on worker key, a date between the window limits,
                            ' and type 'F'. The limits are written as dd/MM/yyyy text inside the
                            ' filter expression.
                            cFALTAS = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " & _
                            "(fha194>='" & Format(mFI, "dd/MM/yyyy") & "' and fha194<='" & Format(mFF, "dd/MM/yyyy") & "') and (tipo ='F')"
                            ' Each matching row counts as one day, so two rows for the same date
                            ' count as two.
                            mDIAS = gdtFALTAS.Select(cFALTAS).Length

                            'RESTRINGIR FALTAS 
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDIAS > 6 Then
                                mDIAS = 6
                            End If

                            ' The count is stored in Cap1 as well as Total. Capturado stays false,
                            ' so the next run recomputes the count and overwrites Cap1.
                            mCONCEPTOS.Item("DIASF").Cap1 = mDIAS
                            mCONCEPTOS.Item("DIASF").Total = mDIAS
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same window and last-movement rule as DIASF, but counts type 'PP' rows in
    ''' gdtAUSENTISMOSc instead of gdtFALTAS, with no cap.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDIAS As Integer = 0
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            Dim cFALTAS As String
                            Dim mFI As Date, mFF As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFI = .FechaCorteInicial
                                mFF = .FechaCorteFinal
                            Else
                                mFI = .FechaInicial
                                mFF = .FechaFinal
                            End If

                            If (mTRABAJADOR.FechaUltimoMov >= mFI And mTRABAJADOR.FechaUltimoMov <= mFF) Then
                                mFI = mTRABAJADOR.FechaUltimoMov
                            End If

                            cFALTAS = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " & _
                            "(fha194>='" & Format(mFI, "dd/MM/yyyy") & "' and fha194<='" & Format(mFF, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            mDIAS = gdtAUSENTISMOSc.Select(cFALTAS).Length
                            mCONCEPTOS.Item("DPXP").Cap1 = mDIAS
                            mCONCEPTOS.Item("DPXP").Total = mDIAS
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same window and last-movement rule as DIASF, counting type 'R' rows in
    ''' gdtAUSENTISMOSc with no cap. Each row adds one to the count.
    ''' </summary>
    Public Overridable Function c_RETA_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDIAS As Integer = 0
                        If mCONCEPTOS.Item("RETA").Capturado Then
                            mCONCEPTOS.Item("RETA").Total = mCONCEPTOS.Item("RETA").Cap1
                        Else
                            Dim cFALTAS As String
                            Dim mFI As Date, mFF As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFI = .FechaCorteInicial
                                mFF = .FechaCorteFinal
                            Else
                                mFI = .FechaInicial
                                mFF = .FechaFinal
                            End If

                            If (mTRABAJADOR.FechaUltimoMov >= mFI And mTRABAJADOR.FechaUltimoMov <= mFF) Then
                                mFI = mTRABAJADOR.FechaUltimoMov
                            End If

                            cFALTAS = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " & _
                            "(fha194>='" & Format(mFI, "dd/MM/yyyy") & "' and fha194<='" & Format(mFF, "dd/MM/yyyy") & "') and (tipo ='R')"
                            mDIAS = gdtAUSENTISMOSc.Select(cFALTAS).Length
                            mCONCEPTOS.Item("RETA").Cap1 = mDIAS
                            mCONCEPTOS.Item("RETA").Total = mDIAS
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_RETA_Retardos : " & ex.Message)
        End Try

    End Function

    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mExento As Double
                Dim ii As Object
                Dim mIntegrado As Double
                ' The exemption base is the paid days DVIG + DVAC + DPEND, converted to Integer.
                ' DVIG must already be reduced by DAUS and DINCAP here.
                Dim i As Integer = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total
                ' The cap is either the daily UMA or the minimum wage, depending on the concept's
                ' AplicaUma flag, times the day count. The result is truncated to a whole amount,
                ' so 100.5 × 7 = 703.5 becomes 703.
                mIntegrado = CDbl(IIf(.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * i
                mIntegrado = Decimal.Truncate(mIntegrado)

                'Buscar los Conceptos Unidos en esta variable para sustituir lo 
                ' que aparece mas abajo
                Dim xConceptot As String
                ' The configured list of concept keys whose totals are pooled into 49.
                xConceptot = gPARAMS02.ConceptosPrevisionSocial

                ' The list is split on commas, spaces dropped, and each entry is looked up as
                ' its own concept key.
                For Each ii In Replace(xConceptot, " ", "").Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
                    ' Each listed total is added onto 49's existing Total rather than replacing
                    ' it, so running this method twice on the same collection counts the listed
                    ' amounts twice.
                    .Item("49").Total += .Item(ii).Total
                Next

                ' The exempt part is the smaller of the pooled total and the cap. With a total of
                ' 900 and a cap of 703, 703 is exempt and 197 is taxed.
                mExento = IIf(.Item("49").Total <= mIntegrado, _
                                          .Item("49").Total, mIntegrado)
                .Item("EX49").Total = mExento

                ' EXEN and PGR1 are running totals shared with other concepts, so only this
                ' method's share is added to them.
                .Item("EXEN").Total += .Item("EX49").Total
                .Item("PGR1").Total += .Item("49").Total - .Item("EX49").Total
                .Item("49").Exento = mExento
                .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVAC either from a captured value or from the worker's vacation days.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mDV As Integer
            With mTRABAJADOR
                With mCONCEPTOS
                    ' A captured Cap1 of zero leaves Total unchanged instead of setting it to
                    ' zero. Without a capture, only a positive worker value is written.
                    If .Item("DVAC").Capturado Then
                        If .Item("DVAC").Cap1 <> 0 Then
                            .Item("DVAC").Total = .Item("DVAC").Cap1
                        End If
                    Else
                        mDV = mTRABAJADOR.DiasVacaciones
                        If mDV > 0 Then
                            .Item("DVAC").Total = mDV
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVIG, the base day count that most later calculations read.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim xTRA As CLS_TRABAJADORc
        Try
            xTRA = mTRABAJADOR
            With xTRA
                With mCONCEPTOS
                    ' As with DVAC, a captured Cap1 of zero does not overwrite Total. The
                    ' uncaptured path always writes the worker's worked days, even when that value
                    ' is zero.
                    If .Item("DVIG").Capturado Then
                        If .Item("DVIG").Cap1 <> 0 Then
                            .Item("DVIG").Total = .Item("DVIG").Cap1
                        End If
                    Else
                        .Item("DVIG").Total = xTRA.DiasTrabajados
                    End If

                    ' Negative results are clamped to zero. The later subtractions in DAUS and
                    ' DINCAP are not clamped.
                    If .Item("DVIG").Total < 0 Then
                        .Item("DVIG").Total = 0
                    End If
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & xTRA.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The value is one sixth of DVIG. For example, 6 days gives 1 and 3 days gives 0.5, so DVIG
    ''' must be final before this runs.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim xTRA As CLS_TRABAJADORc
        Try
            xTRA = mTRABAJADOR
            With mCONCEPTOS
                Dim retval As Object = .Item("DVIG").Total / 6
                .Item("SEPD").Total = retval
            End With
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & xTRA.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Either a nonzero Cap1 or the Capturado flag selects the captured path.
                    If .Item("DAUS").Cap1 <> 0 Or .Item("DAUS").Capturado Then
                        ' DAUS becomes the captured days plus the worker's own absence days, but
                        ' only the captured part is taken out of DVIG. With Cap1 = 2,
                        ' DiasAusentismo = 1 and DVIG = 7, DAUS becomes 3 and DVIG becomes 5.
                        .Item("DAUS").Total = .Item("DAUS").Cap1 + mTRABAJADOR.DiasAusentismo
                        ' Running this method again subtracts the captured days from DVIG again.
                        .Item("DVIG").Total -= .Item("DAUS").Cap1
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
    ''' Copies the worker's rest days into DDESC, with no captured override.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                .Item("DDESC").Total = mTRABAJADOR.DiasDescanso
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' When captured, DINCAP takes Cap1 and the same days come out of DVIG. Otherwise
                ' the worker's disability days are stored and DVIG is not touched.
                If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                    .Item("DVIG").Total -= .Item("DINCAP").Cap1
                Else
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS

                    ' Both thresholds are multiples of one daily base: T1 is 25 times it and T3 is
                    ' 3 times it. The base is the UMA or the minimum wage, depending on the PIMSP
                    ' AplicaUma flag.
                    Dim Umas As Double = IIf(.Item("PIMSP").AplicaUma = "SI", _
                             gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim T1 As Double = Umas * 25
                    Dim T3 As Double = Umas * 3

                    Dim mRows() As DataRow
                    ' The newest rate row dated on or before now is used. If no row matches, every
                    ' rate stays 0, and only the work-risk term below can be nonzero.
                    mRows = dbPORCIMSS.Select("FECHA<='" & CStr(Now) & "'", "FECHA DESC")

                    Dim mRow As DataRow
                    Dim cfp As Double = 0 'cuota fija patronal
                    Dim cpp As Double = 0 'cuota patronal porcentual
                    Dim pdp As Double = 0 'prestacion en dinero patron
                    Dim crpp As Double = 0 'cuota riesgo patron porcentual
                    Dim ivp As Double = 0 'invalidez y vida patronal
                    Dim guard As Double = 0
                    Dim ivst As Double = 0 'ivs trabajador
                    Dim retiro As Double = 0
                    Dim cvp As Double = 0
                    Dim APFINV As Double = 0

                    If (mRows.Length > 0) Then
                        mRow = mRows(0)
                        cfp = mRow.Item("cfp")
                        cpp = mRow.Item("cpp")
                        pdp = mRow.Item("pdp")
                        crpp = mRow.Item("crpp")
                        ivp = mRow.Item("ivp")
                        guard = mRow("guard")
                        ivst = mRow.Item("ivst")
                        ' Blank retiro, cvp and APINF values are read as 0. The other rate columns
                        ' are converted directly.
                        retiro = IIf(IsDBNull(mRow("retiro")), 0, mRow("retiro"))
                        cvp = IIf(IsDBNull(mRow("cvp")), 0, mRow("cvp"))
                        APFINV = IIf(IsDBNull(mRow("APINF")), 0, mRow("APINF"))

                    End If

                    'Buscar prima de Riesgos de trabajo del registro patronal
                    Dim TPA As Integer 'Total de dias ausentes
                    Dim TID As Integer 'Total dias Incapacidad

                    TPA = .Item("DAUS").Total
                    TID = .Item("DINCAP").Total
                    Dim mROW3() As DataRow
                    ' The work-risk rate comes from the first registration row that matches the
                    ' worker key. With no row it is 0, so the risk term is zero.
                    mROW3 = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")

                    Dim PRT As Double 'prima de riesgo de trabajo
                    If mROW3.Length > 0 Then
                        mRow = mROW3(0)
                        PRT = mRow.Item("RIESGO_TRABAJO")
                    Else 'PARA TRABAJADORES INDEPENDIENTES
                        PRT = 0
                    End If
                    ' The fixed fee, cash and medical terms exclude only disability days (TID).
                    ' The risk, pension, guard and CensantiaVejez terms exclude both disability
                    ' and absence days (TID + TPA).
                    Dim mcuotaFija As Double = (Umas) * (mPERIODO.Dias - TID) * (cfp / 100)
                    Dim mcuotaPorciento As Double

                    ' Only the part of the integrated salary above T3 pays this rate. With T3 =
                    ' 300, salary 450, 7 days and cpp 1.1: 150 × 7 × 0.011 = 11.55.
                    If mTRABAJADOR.SueldoIntegrado > T3 Then
                        mcuotaPorciento = (mTRABAJADOR.SueldoIntegrado - T3) * (mPERIODO.Dias - TID) * (cpp / 100)
                    Else
                        mcuotaPorciento = 0
                    End If

                    Dim mdineroEspecie As Double = (mTRABAJADOR.SueldoIntegrado) * (mPERIODO.Dias - TID) * (pdp / 100)
                    Dim mgastosMedicos As Double = (mTRABAJADOR.SueldoIntegrado) * (mPERIODO.Dias - TID) * (crpp / 100)
                    Dim mRiesgoTrabajo As Double = (mTRABAJADOR.SueldoIntegrado) * (mPERIODO.Dias - (TID + TPA)) * (PRT / 100)
                    Dim Pension As Double
                    Dim mEGIDOf As Double
                    Dim CensantiaVejez As Double
                    Dim ProvCesant As Double = 0

                    ' At or above T1, the base is Umas times the row's ivst instead of the salary.
                    ' Below T1 the base is salary times days.
                    If mTRABAJADOR.SueldoIntegrado >= T1 Then
                        Pension = (Umas) * (ivst) * (mPERIODO.Dias - (TID + TPA)) * (ivp / 100)
                    Else
                        Pension = (mTRABAJADOR.SueldoIntegrado) * (mPERIODO.Dias - (TID + TPA)) * (ivp / 100)
                    End If

                    mEGIDOf = (mTRABAJADOR.SueldoIntegrado) * (mPERIODO.Dias - (TID + TPA)) * (guard / 100)

                    ' CensantiaVejez uses the same T1 split as Pension, with the cvp rate.
                    If mTRABAJADOR.SueldoIntegrado >= T1 Then
                        CensantiaVejez = (Umas) * (ivst) * (mPERIODO.Dias - (TID + TPA)) * (cvp / 100)

                        Dim Sueldos, Sueldos2 As Double
                        Sueldos = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total
                        Sueldos2 = (Sueldos / 12)
                        ProvCesant = (APFINV / 100)

                    Else
                        CensantiaVejez = (mTRABAJADOR.SueldoIntegrado) * (mPERIODO.Dias - (TID + TPA)) * (cvp / 100)
                        Dim Sueldos, Sueldos2 As Double
                        Sueldos = mTRABAJADOR.SueldoIntegrado
                        Sueldos2 = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total
                        ProvCesant = (APFINV / 100)

                    End If

                    ' Pension and CensantiaVejez are also stored on their own in PROIV and PROCV.
                    .Item("PROIV").Total = Pension
                    .Item("PROCV").Total = CensantiaVejez

                    ' PIMSP is the sum of the eight terms computed above.
                    .Item("PIMSP").Total = mcuotaFija + mcuotaPorciento + mdineroEspecie + mgastosMedicos + mRiesgoTrabajo + Pension + mEGIDOf + CensantiaVejez
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim TPA As Integer
                    TPA = .Item("DAUS").Total
                    ' The result is integrated salary × (period days − DAUS) × 5%. Disability days
                    ' are not subtracted here. For example, salary 400, 7 days and 1 absence give
                    ' 400 × 6 × 0.05 = 120.
                    .Item("PINFP").Total = (mTRABAJADOR.SueldoIntegrado) * (mPERIODO.Dias - TPA) * 0.05
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'La formula es la Clave conceptos de Integracion CLCI
        Dim mROW() As DataRow
        Dim mROW2 As DataRow
        ' Holds a seniority in years, which is compared with the antiguedad column.
        Dim mDiasAnitg As Integer
        Try
            With mCONCEPTOS
                Dim mAGUI As Double
                ' Seniority is the completed years of service, plus 1. A December hire with a
                ' period ending the next January is looked up as seniority 1.
                mDiasAnitg = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                ' DateDiff counts calendar-year boundaries crossed, not full years served. If the
                ' anniversary for the computed count falls after the period end, one year is taken
                ' back.
                If DateAdd(DateInterval.Year, mDiasAnitg - 1, mTRABAJADOR.FechaIngreso) > mPERIODO.FechaFinal Then mDiasAnitg -= 1
                ' The factor row is found by worker type and seniority. If none matches, mAGUI
                ' stays 0 and PROAG is written as 0.
                mROW = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mDiasAnitg & "'")
                If (mROW.Length > 0) Then
                    mROW2 = mROW(0)
                    ' Prorates the table's yearly days over the paid days. With dias_aguinaldo =
                    ' 15, 7 paid days and a daily salary of 365: 15/365 × 7 × 365 = 105.
                    mAGUI = (CInt(mROW2("dias_aguinaldo")) / 365) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If

                .Item("PROAG").Total = mAGUI

            End With
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same seniority lookup and formula as PROAG, but writes the result to AGUI.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'La formula es la Clave conceptos de Integracion CLCI
        Dim mROW() As DataRow
        Dim mROW2 As DataRow
        Dim mDiasAnitg As Integer
        Try
            With mCONCEPTOS
                Dim mAGUI As Double
                mDiasAnitg = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                If DateAdd(DateInterval.Year, mDiasAnitg - 1, mTRABAJADOR.FechaIngreso) > mPERIODO.FechaFinal Then mDiasAnitg -= 1
                mROW = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mDiasAnitg & "'")
                If (mROW.Length > 0) Then
                    mROW2 = mROW(0)
                    mAGUI = (CInt(mROW2("dias_aguinaldo")) / 365) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If

                .Item("AGUI").Total = mAGUI

            End With
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same seniority lookup as PROAG, but prorates dias_vacaciones instead.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mROW() As DataRow
        Dim mROW2 As DataRow
        Dim mDiasAnitg As Integer
        Try
            With mCONCEPTOS
                Dim mVACA As Double
                mDiasAnitg = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                If DateAdd(DateInterval.Year, mDiasAnitg - 1, mTRABAJADOR.FechaIngreso) > mPERIODO.FechaFinal Then mDiasAnitg -= 1
                mROW = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mDiasAnitg & "'")
                If (mROW.Length > 0) Then
                    mROW2 = mROW(0)
                    ' With dias_vacaciones = 12, 14 paid days and a daily salary of 365: 12/365 ×
                    ' 14 × 365 = 168. With no matching row, PVAC is written as 0.
                    mVACA = (CInt(mROW2("dias_vacaciones")) / 365) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If

                .Item("PVAC").Total = mVACA
            End With
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

End Class
