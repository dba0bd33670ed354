' Counts a worker's absence and leave days for a pay period, turns them into worked days, payroll
' days and the seventh-day amount, then adds up the social-welfare and exempt amounts and
' estimates the employer's IMSS quotas. Every method reads and writes the Total and Cap1 of
' concepts in the shared mCONCEPTOS collection, keyed by concept code, and reads the global
' settings gPARAMS02 and global DataTables. The data dependencies fix the call order. The counting
' methods fill DVAC and DIASC before c_DVIG_DiasTrabajados and c_DNOM_DiasDeNomina read them.
' c_SEPD_SeptimoDia divides DVIG and, under PagoVigencia "NO", scales the day totals and rebuilds
' DAUS. c_PIMSP_PROVISION_IMSS_ later reads DAUS and DINCAP. Each method with a body reports any
' exception in a MessageBox and does not rethrow, so totals already written before the failure
' stay as they were.
Partial Public Class CLS_ZENROZO
    Implements I_FORMULARIO
    ''' <summary>
    ''' Counts special-leave ('PE') rows in the worker's own absence table whose date lies within
    ''' FechaInicial..FechaFinal, both ends included. When a value was captured, Cap1 is copied to
    ''' Total instead and no table is read. If GetAusentismos returns Nothing, lCUENTA stays 0, so
    ''' DPE is set to zero rather than left untouched.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim lCUENTA As Integer = 0
        Dim dtAUSENTISMOS As System.Data.DataTable
        Dim lQUERY As String
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS("DPE").Capturado Then
                            mCONCEPTOS("DPE").Total = mCONCEPTOS("DPE").Cap1
                        Else
                            dtAUSENTISMOS = mTRABAJADOR.GetAusentismos()
                            If dtAUSENTISMOS IsNot Nothing Then
                                ' The #...# delimiters make DataTable.Select read the bounds as
                                ' date literals, which its expression syntax expects in
                                ' month-first order, hence the MM/dd/yyyy format.
                                lQUERY = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                                ' Each matching row counts as one day, so two rows on the same
                                ' date count as two.
                                lCUENTA = dtAUSENTISMOS.Select(lQUERY).Length
                            End If
                            mCONCEPTOS("DPE").Total = lCUENTA
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts paid-leave rows (tipo 'C') for this worker in the shared table gdtAUSENTISMOSc. When
    ''' PagoVigencia is anything but "NO" and nothing was captured, DIASC.Total is not written here
    ''' and keeps whatever it already held.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
            End With
            With mCONCEPTOS
                With mPERIODO
                    Dim lCUENTA As Integer = 0
                    If mCONCEPTOS("DIASC").Capturado Then
                        mCONCEPTOS("DIASC").Total = mCONCEPTOS("DIASC").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim lFECHA1 As Date
                            Dim lFECHA2 As Date
                            ' TipoCorteAusentismo "A" selects the period's cut-off window
                            ' FechaCorteInicial..FechaCorteFinal; any other value uses the pay
                            ' window FechaInicial..FechaFinal.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                lFECHA1 = mPERIODO.FechaCorteInicial
                                lFECHA2 = mPERIODO.FechaCorteFinal
                            Else
                                lFECHA1 = mPERIODO.FechaInicial
                                lFECHA2 = mPERIODO.FechaFinal
                            End If
                            ' A last movement inside the window moves the start up to that date.
                            ' For example, with a window from day 1 to day 15 and FechaUltimoMov
                            ' on day 10, only days 10 to 15 are counted. A movement outside the
                            ' window leaves the start unchanged.
                            If mTRABAJADOR.FechaUltimoMov >= lFECHA1 And mTRABAJADOR.FechaUltimoMov <= lFECHA2 Then
                                lFECHA1 = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Unlike the #...# literals in c_DPE_DiasPermisoEspecial, these bounds
                            ' are quoted dd/MM/yyyy text, so the format must match how fha194
                            ' compares in gdtAUSENTISMOSc.
                            Dim lQUERY As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " &
                                    "(fha194>='" & Format(lFECHA1, "dd/MM/yyyy") & "' and fha194<='" & Format(lFECHA2, "dd/MM/yyyy") & "') and " &
                                    "(tipo ='C')"
                            lCUENTA = gdtAUSENTISMOSc.Select(lQUERY).Length
                            mCONCEPTOS("DIASC").Total = lCUENTA
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same windowing and counting as c_DIASC_DiasPermisoConSueldo, but counts rest-day
    ''' rows (tipo 'D') into DDESC. It likewise writes nothing unless PagoVigencia is "NO" or a
    ''' value was captured.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
            End With
            With mCONCEPTOS
                With mPERIODO
                    Dim lCUENTA As Integer = 0
                    If mCONCEPTOS("DDESC").Capturado Then
                        mCONCEPTOS("DDESC").Total = mCONCEPTOS("DDESC").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim lFECHA1 As Date
                            Dim lFECHA2 As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                lFECHA1 = mPERIODO.FechaCorteInicial
                                lFECHA2 = mPERIODO.FechaCorteFinal
                            Else
                                lFECHA1 = mPERIODO.FechaInicial
                                lFECHA2 = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= lFECHA1 And mTRABAJADOR.FechaUltimoMov <= lFECHA2 Then
                                lFECHA1 = mTRABAJADOR.FechaUltimoMov
                            End If
                            Dim lQUERY As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " &
                                    "(fha194>='" & Format(lFECHA1, "dd/MM/yyyy") & "' and fha194<='" & Format(lFECHA2, "dd/MM/yyyy") & "') and " &
                                    "(tipo ='D')"
                            lCUENTA = gdtAUSENTISMOSc.Select(lQUERY).Length
                            mCONCEPTOS("DDESC").Total = lCUENTA
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same windowing and counting as c_DIASC_DiasPermisoConSueldo, but counts tipo 'X'
    ''' rows into DIASX. DIASX is later scaled, but not summed into DAUS, by c_SEPD_SeptimoDia.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
            End With
            With mCONCEPTOS
                With mPERIODO
                    Dim lCUENTA As Integer = 0
                    If mCONCEPTOS("DIASX").Capturado Then
                        mCONCEPTOS("DIASX").Total = mCONCEPTOS("DIASX").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim lFECHA1 As Date
                            Dim lFECHA2 As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                lFECHA1 = mPERIODO.FechaCorteInicial
                                lFECHA2 = mPERIODO.FechaCorteFinal
                            Else
                                lFECHA1 = mPERIODO.FechaInicial
                                lFECHA2 = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= lFECHA1 And mTRABAJADOR.FechaUltimoMov <= lFECHA2 Then
                                lFECHA1 = mTRABAJADOR.FechaUltimoMov
                            End If
                            Dim lQUERY As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " &
                                    "(fha194>='" & Format(lFECHA1, "dd/MM/yyyy") & "' and fha194<='" & Format(lFECHA2, "dd/MM/yyyy") & "') and " &
                                    "(tipo ='X')"
                            lCUENTA = gdtAUSENTISMOSc.Select(lQUERY).Length
                            mCONCEPTOS("DIASX").Total = lCUENTA
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts vacation days from gdtVACACIONES rather than the absence table, matching
    ''' CLAVE_TRABAJADOR and CLAVE_AUSENTISMO 'V'. Unlike the DIASC, DDESC and DIASX counters, it
    ''' runs under either PagoVigencia value, and its window switch is TipoCorteVacaciones instead
    ''' of TipoCorteAusentismo.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lCUENTA As Integer = 0
        Dim lQUERY As String
        Try
            With mTRABAJADOR
            End With
            With mCONCEPTOS
                With mPERIODO
                    If mCONCEPTOS("DVAC").Capturado Then
                        mCONCEPTOS("DVAC").Total = mCONCEPTOS("DVAC").Cap1
                    Else
                        Dim lFECHA1 As Date
                        Dim lFECHA2 As Date
                        If gPARAMS02.TipoCorteVacaciones = "A" Then
                            lFECHA1 = mPERIODO.FechaCorteInicial
                            lFECHA2 = mPERIODO.FechaCorteFinal
                        Else
                            lFECHA1 = mPERIODO.FechaInicial
                            lFECHA2 = mPERIODO.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= lFECHA1 And mTRABAJADOR.FechaUltimoMov <= lFECHA2 Then
                            lFECHA1 = mTRABAJADOR.FechaUltimoMov
                        End If
                        lQUERY = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(lFECHA1, "dd/MM/yyyy") & "' and FECHA<='" & Format(lFECHA2, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                        lCUENTA = gdtVACACIONES.Select(lQUERY).Length
                        mCONCEPTOS("DVAC").Total = lCUENTA
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Worked days are DiasTrabajados minus the DVAC, DIASC and DPXP totals, so those must be
    ''' filled first. For example, 15 days with 2 vacation days, 1 paid-leave day and 0 DPXP gives
    ''' 12.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lAUS As Double = 0
        Dim lREST As Double = 0
        Try
            With mTRABAJADOR
            End With
            With mPERIODO
            End With
            With mCONCEPTOS
                If mCONCEPTOS("DVIG").Capturado Then
                    mCONCEPTOS("DVIG").Total = mCONCEPTOS("DVIG").Cap1
                Else
                    lAUS = mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPXP").Total
                    ' lREST adds DIASF, DIASO, DIASP, DIASR and DIASS. It only decides the 15-day
                    ' rule below and is never subtracted from DVIG.
                    lREST = mCONCEPTOS("DIASF").Total + mCONCEPTOS("DIASO").Total + mCONCEPTOS("DIASP").Total + mCONCEPTOS("DIASR").Total + mCONCEPTOS("DIASS").Total

                    mCONCEPTOS("DVIG").Total = mTRABAJADOR.DiasTrabajados - lAUS

                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' In a period whose Categoria starts with 'Q', under "NO", reaching 15 of
                        ' those days replaces the subtraction result with exactly 15. For example,
                        ' lREST 16 with DiasTrabajados - lAUS of 10 still yields 15.
                        If Mid(mPERIODO.Categoria, 1, 1) = "Q" And lREST >= 15 Then
                            mCONCEPTOS("DVIG").Total = 15
                        End If
                    End If
                    ' The result is clamped at zero, so 3 worked days with 5 vacation days gives 0
                    ' rather than -2.
                    If mCONCEPTOS("DVIG").Total < 0 Then
                        mCONCEPTOS("DVIG").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Payroll days follow a fixed precedence. A captured DNOM also overwrites DVIG.Total with its
    ''' Cap1. Otherwise, a captured DVIG passes DVIG's current Total to DNOM. Otherwise, DNOM is
    ''' computed according to PagoVigencia. Both computed branches add SEPD's current Total, so the
    ''' result depends on whether c_SEPD_SeptimoDia has already run.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mFAC As Double = 0.0#
        Dim mREST As Double = 0.0#
        Dim lBINCAP As Double = 0.0#
        Try
            With mTRABAJADOR
            End With
            With mCONCEPTOS
                If .Item("DNOM").Capturado Then
                    .Item("DNOM").Total = .Item("DNOM").Cap1
                    .Item("DVIG").Total = .Item("DNOM").Cap1
                Else
                    If .Item("DVIG").Capturado Then
                        .Item("DNOM").Total = .Item("DVIG").Total
                    Else
                        ' Under "SI", mFAC and mREST are still 0 at this point, so the result is
                        ' DiasTrabajados - DVAC + SEPD. For example, 15 - 2 + 2.5 = 15.5.
                        If gPARAMS02.PagoVigencia = "SI" Then
                            .Item("DNOM").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                            lBINCAP = .Item("DNOM").Total
                            .Item("DNOM").Total = lBINCAP - (mFAC + mREST) + .Item("SEPD").Total
                        Else
                            ' Under any other value, the base is DiasTrabajados plus SEPD.
                            ' Vacation and paid leave (mFAC) are subtracted and the result is
                            ' clamped at zero before the absence sum is taken away.
                            lBINCAP = mTRABAJADOR.DiasTrabajados + .Item("SEPD").Total
                            mFAC = .Item("DVAC").Total + .Item("DIASC").Total
                            mREST = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                            .Item("DNOM").Total = lBINCAP - mFAC
                            If .Item("DNOM").Total < 0 Then
                                .Item("DNOM").Total = 0
                            End If
                            ' Each absence concept's current Total is copied into its Cap1. DAUS
                            ' then gets both a Cap1 and a Total equal to the sum of the eight
                            ' concepts DIASF, DINCAP, DIASM, DIAST, DIASO, DIASP, DIASR and DIASS.
                            .Item("DIASF").Cap1 = .Item("DIASF").Total
                            .Item("DINCAP").Cap1 = .Item("DINCAP").Total
                            .Item("DIASM").Cap1 = .Item("DIASM").Total
                            .Item("DIAST").Cap1 = .Item("DIAST").Total
                            .Item("DIASO").Cap1 = .Item("DIASO").Total
                            .Item("DIASP").Cap1 = .Item("DIASP").Total
                            .Item("DIASR").Cap1 = .Item("DIASR").Total
                            .Item("DIASS").Cap1 = .Item("DIASS").Total
                            .Item("DAUS").Cap1 = .Item("DINCAP").Cap1 + .Item("DIASM").Cap1 + .Item("DIAST").Cap1 + .Item("DIASF").Cap1 + .Item("DIASO").Cap1 + .Item("DIASP").Cap1 + .Item("DIASR").Cap1 + .Item("DIASS").Cap1
                            .Item("DAUS").Total = .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                            .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                            ' Worked example: DiasTrabajados 15, SEPD 2.5, DVAC 2, DIASC 1 and
                            ' DAUS 3 give 17.5 - 3 = 14.5, then 14.5 - 3 = 11.5.
                            .Item("DNOM").Total = .Item("DNOM").Total - .Item("DAUS").Total
                        End If
                    End If
                End If
                ' This clamp sits outside the branches, so it also applies to a negative captured
                ' Cap1, a copied DVIG and the "SI" result.
                If .Item("DNOM").Total < 0 Then
                    .Item("DNOM").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The seventh day is always DVIG's Total divided by 6, written to both Cap1 and Total. For
    ''' example, 12 worked days give 2, and 13 give about 2.1667.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
            End With
            With mCONCEPTOS
                If .Item("SEPD").Capturado Then
                    .Item("SEPD").Total = .Item("SEPD").Cap1
                Else

                    ' The PagoVigencia branch only fills a local lDIA; SEPD itself is set from
                    ' DVIG under both values.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim lDIA As Double = 0
                        lDIA = .Item("DNOM").Total / 6
                    Else
                        Dim lDIA As Double = 0
                        lDIA = .Item("DVIG").Total / 6
                    End If
                    .Item("SEPD").Cap1 = .Item("DVIG").Total / 6
                    .Item("SEPD").Total = .Item("DVIG").Total / 6
                End If

                ' This step runs even when SEPD was captured. Under "NO", each listed day total of
                ' at least 1 is multiplied by 1.1666, and any total below 1, such as 0.5, becomes
                ' 0. For example, 3 vacation days become 3.4998. Calling the method twice scales
                ' the totals twice.
                If gPARAMS02.PagoVigencia = "NO" Then
                    .Item("DIASF").Total = IIf(.Item("DIASF").Total >= 1, .Item("DIASF").Total * 1.1666, 0)
                    .Item("DIASO").Total = IIf(.Item("DIASO").Total >= 1, .Item("DIASO").Total * 1.1666, 0)
                    .Item("DIASP").Total = IIf(.Item("DIASP").Total >= 1, .Item("DIASP").Total * 1.1666, 0)
                    .Item("DIASR").Total = IIf(.Item("DIASR").Total >= 1, .Item("DIASR").Total * 1.1666, 0)
                    .Item("DIASS").Total = IIf(.Item("DIASS").Total >= 1, .Item("DIASS").Total * 1.1666, 0)
                    .Item("DIASC").Total = IIf(.Item("DIASC").Total >= 1, .Item("DIASC").Total * 1.1666, 0)
                    .Item("DDESC").Total = IIf(.Item("DDESC").Total >= 1, .Item("DDESC").Total * 1.1666, 0)
                    .Item("DIASX").Total = IIf(.Item("DIASX").Total >= 1, .Item("DIASX").Total * 1.1666, 0)
                    .Item("DVAC").Total = IIf(.Item("DVAC").Total >= 1, .Item("DVAC").Total * 1.1666, 0)
                    ' DAUS is rebuilt from the scaled totals. DINCAP, DIASM and DIAST enter as
                    ' they stand because they are not scaled here. DIASC, DDESC, DIASX and DVAC
                    ' are scaled but are not part of DAUS.
                    .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the Total of every perception-type ('P') concept listed in ConceptosPrevisionSocial
    ''' into concept 49, then copies the result into EX49. The sum is added onto 49's existing Total
    ''' rather than replacing it, so 49 must start from the intended base.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lCONCEPTO As CLS_CONCEPTO
        Dim lCLAVE As String
        Try
            With mCONCEPTOS
                For Each lCONCEPTO In mCONCEPTOS ' enumera los movimientos
                    ' The configured list holds keys each followed by a comma. Commas on both
                    ' sides stop a key like "9" from matching "49,".
                    lCLAVE = "," & lCONCEPTO.Clave.Trim & ","
                    ' Spaces are stripped from the list and a leading comma is added. For example,
                    ' the list "1, 49," is searched as ",1,49,", where key 49 matches ",49,".
                    If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), lCLAVE) > 0 And lCONCEPTO.TipoConcepto.Trim = "P" Then
                        .Item("49").Total += lCONCEPTO.Total 'suma el total
                    End If
                Next
                .Item("EX49").Total = .Item("49").Total
            End With

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums the Exento of each perception with a non-zero Total, plus concept 49 whatever its type
    ''' or total, and stores the result in EXEN, replacing its previous value. Because 49 is
    ''' included by key, it should hold its final value from c_49_PREVISION_SOCIAL_ first.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lCONCEPTO As CLS_CONCEPTO
        Dim lEXENTO_NOMINA As Double = 0
        Try
            For Each lCONCEPTO In mCONCEPTOS 'enumera movimientos
                If (lCONCEPTO.TipoConcepto.Trim = "P" And lCONCEPTO.Total <> 0) Or lCONCEPTO.Clave.Trim = "49" Then 'si la percepcion es diferente de 0
                    lEXENTO_NOMINA += lCONCEPTO.Exento 'acumula exentos de la tabla de movimientos
                End If
            Next
            mCONCEPTOS("EXEN").Total = lEXENTO_NOMINA
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

    End Function

    ''' <summary>
    ''' Hands the whole taxable-perception computation to MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_
    ''' and only adds the error message.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Estimates the employer's IMSS quotas for the period from SueldoIntegrado, the rate row in
    ''' effect and the worker's work-risk percentage. It stores lIV_Pesos in PROIV, lCVP_Pesos in
    ''' PROCV, and the sum of eight quota amounts in PIMSP.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    '-inicio definiendo base para retiro
                    Dim lSMF As Double = IIf(mCONCEPTOS("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim b_25vsmf As Double = lSMF * 25
                    Dim b_3vsmf As Double = lSMF * 3
                    '-consultando tablas porcentajes v/plaza servicio y incapacidad
                    Dim lDFV As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0)
                    Dim lDFT As Integer = 0
                    Dim lDFM As Integer = 0
                    Dim dias_hombre_del_mes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    Dim dtPORCIMSS As DataRow()
                    Dim drPORCIMSS As DataRow
                    ' Rate rows dated on or before the period's end are sorted newest first, so
                    ' the first row is the one in effect. With no such row, every rate stays 0 and
                    ' each amount except the work-risk one comes out 0.
                    Dim lQUERY As String = "FECHA<='" & mPERIODO.FechaFinal & "'"
                    dtPORCIMSS = dbPORCIMSS.Select(lQUERY, "FECHA DESC")
                    Dim lCFP As Double '='cuota fija patronal
                    Dim lCPP As Double '='cuota patronal prestaciones en dinero
                    Dim lPDP As Double '='prestaciones del patron
                    Dim lCRPP As Double '='cuota patronal pensionados
                    Dim lRT As Double '=riesgos de trabajo
                    Dim lIV As Double
                    Dim lGUARD As Double '=cont. patronal 1499p-25VSMF/Guarderias
                    Dim lIVST As Double '=valor fijo vsmf
                    Dim lRET As Double '=retiro
                    Dim lCVP As Double '=vejez patronal
                    Dim lAPINF As Double '=aportaciones patronales infonavit

                    If dtPORCIMSS.Length > 0 Then
                        drPORCIMSS = dtPORCIMSS(0)

                        lCFP = drPORCIMSS.Item("cfp")
                        lCPP = drPORCIMSS.Item("cpp")
                        lPDP = drPORCIMSS.Item("pdp")
                        lCRPP = drPORCIMSS.Item("crpp")
                        lIV = drPORCIMSS.Item("ivp")
                        lGUARD = drPORCIMSS.Item("guard")
                        lIVST = drPORCIMSS.Item("ivst")
                        ' Only retiro, cvp and APINF are checked for DBNull and defaulted to 0. A
                        ' null in any other rate column fails the conversion to Double and ends
                        ' the method in the catch.
                        lRET = IIf(Not IsDBNull(drPORCIMSS.Item("retiro")), drPORCIMSS.Item("retiro"), 0)
                        lCVP = IIf(Not IsDBNull(drPORCIMSS.Item("cvp")), drPORCIMSS.Item("cvp"), 0)
                        lAPINF = IIf(Not IsDBNull(drPORCIMSS.Item("APINF")), drPORCIMSS.Item("APINF"), 0)
                    End If

                    'calculando dias
                    Dim lDias_aplicar_patronales_cff As Integer = mCONCEPTOS("DAUS").Total - mCONCEPTOS("DINCAP").Total ' total de faltas justificadas, descansos, vacaciones
                    Dim lDias_aplicar_patronales_cea As Integer = mCONCEPTOS("DINCAP").Total

                    '-consultando tablas reg. patronales
                    Dim dtREgPatronales As DataRow()
                    Dim drREgPatronales As DataRow
                    Dim lRIESGO_TRABAJO_Prc As Double
                    ' The work-risk percentage comes from the worker's first row in
                    ' gdtREgPATRONALES, matched on the untrimmed Clave, or is 0 when no row
                    ' matches.
                    lQUERY = "CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'"
                    dtREgPatronales = gdtREgPATRONALES.Select(lQUERY)

                    If dtREgPatronales.Length > 0 Then
                        drREgPatronales = dtREgPatronales(0)
                        lRIESGO_TRABAJO_Prc = drREgPatronales.Item("RIESGO_TRABAJO")
                    Else
                        lRIESGO_TRABAJO_Prc = 0
                    End If

                    'calculando inicio variables cálculo
                    Dim lCFP_Pesos As Double '=cuota fija patronal
                    Dim lCPP_Pesos As Double '=cuota patronal prestaciones en dinero
                    Dim lPDP_Pesos As Double '=prestaciones del patron
                    Dim lCRPP_Pesos As Double '=cuota patronal pensionados
                    Dim lRT_Pesos As Double '=riesgos de trabajo
                    Dim lIV_Pesos As Double
                    Dim lGUARD_Pesos As Double '=cont. patronal 1499p-25VSMF/Guarderias
                    Dim lIVST_Pesos As Double '=valor fijo vsmf
                    Dim lCVP_Pesos As Double '=cesantia y vejez patronal
                    Dim lRET_Pesos As Double '=retiro patronal
                    Dim lAPINF_Pesos As Double
                    Dim lTOTAL_PATRONALES As Double
                    Dim lDNOM As Double
                    Dim lSEPD As Double
                    Dim lPEND As Double
                    Dim lOTROS As Double

                    '-calculando patronales
                    lCFP_Pesos = lSMF * (mPERIODO.Dias + lDFV + lDFT - lDias_aplicar_patronales_cea) * (lCFP / 100)
                    ' Only the part of the salary above 3× the base is charged. For example,
                    ' SueldoIntegrado 500 with a base of 100 is charged on 200 per day, and 300 or
                    ' less gives 0.
                    If mTRABAJADOR.SueldoIntegrado > b_3vsmf Then
                        lCPP_Pesos = (mTRABAJADOR.SueldoIntegrado - b_3vsmf) * (mPERIODO.Dias + lDFV + lDFT - lDias_aplicar_patronales_cea) * (lCPP / 100)
                    Else
                        lCPP_Pesos = 0
                    End If
                    lPDP_Pesos = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + lDFV + lDFT - lDias_aplicar_patronales_cea) * (lPDP / 100)
                    lCRPP_Pesos = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + lDFV + lDFT - lDias_aplicar_patronales_cea) * (lCRPP / 100)
                    ' The work-risk, lIV, lGUARD and lCVP amounts also subtract the
                    ' lDias_aplicar_patronales_cff days, while lCFP, lCPP, lPDP and lCRPP subtract
                    ' only incapacity days.
                    lRT_Pesos = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + lDFV + lDFT - (lDias_aplicar_patronales_cea + lDias_aplicar_patronales_cff)) * (lRIESGO_TRABAJO_Prc / 100)

                    ' At or above 25× the base, the daily salary is replaced by lSMF × lIVST. For
                    ' example, a base of 100 with lIVST 25 uses 2500 per day.
                    If mTRABAJADOR.SueldoIntegrado >= b_25vsmf Then
                        lIV_Pesos = lSMF * lIVST * (mPERIODO.Dias + lDFV - (lDias_aplicar_patronales_cea + lDias_aplicar_patronales_cff)) * (lIV / 100)
                    Else
                        lIV_Pesos = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + lDFV + lDFT - (lDias_aplicar_patronales_cea + lDias_aplicar_patronales_cff)) * (lIV / 100)
                    End If

                    lGUARD_Pesos = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + lDFV + lDFT - (lDias_aplicar_patronales_cea + lDias_aplicar_patronales_cff)) * (lGUARD / 100)

                    If mTRABAJADOR.SueldoIntegrado >= b_25vsmf Then
                        lCVP_Pesos = lSMF * lIVST * (mPERIODO.Dias + lDFV + lDFT - (lDias_aplicar_patronales_cea + lDias_aplicar_patronales_cff)) * (lCVP / 100)
                        lAPINF_Pesos = mCONCEPTOS("DNOM").Total * mCONCEPTOS("SEPD").Total * mCONCEPTOS("DPEND").Total * (lAPINF / 100)
                    Else
                        lCVP_Pesos = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + lDFV + lDFT - (lDias_aplicar_patronales_cea + lDias_aplicar_patronales_cff)) * (lCVP / 100)
                        lAPINF_Pesos = mTRABAJADOR.SueldoIntegrado * mCONCEPTOS("DNOM").Total * mCONCEPTOS("SEPD").Total * mCONCEPTOS("DPEND").Total * (lAPINF / 100)
                    End If

                    ' PIMSP totals the eight quota amounts computed above, and PROIV and PROCV
                    ' keep two of them separately.
                    mCONCEPTOS("PROIV").Total = lIV_Pesos
                    mCONCEPTOS("PROCV").Total = lCVP_Pesos
                    mCONCEPTOS("PIMSP").Total = lCFP_Pesos + lCPP_Pesos + lPDP_Pesos + lCRPP_Pesos + lRT_Pesos + lIV_Pesos + lGUARD_Pesos + lCVP_Pesos

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function
End Class
