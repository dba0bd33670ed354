' Computes a worker's payroll day counts, employer provisions, a capped exempt split for one
' concept, and the net pay figures. Every method reads and writes the Total of entries in a
' concepts collection keyed by code, and returns no value. The steps depend on each other through
' those totals, so call order matters. DVAC is needed before DVIG, and DVIG before DAUS and
' DINCAP, which subtract from it. Day totals are needed before the provisions, and PERC and DEDU
' before CHEQ, CHEQ1 and TOTA. Rates and factors come from shared global parameters and tables,
' and any exception is shown in a message box, leaving whatever totals were already written.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_TELBEREN : Implements I_FORMULARIO


#Region "PREVISIONES SOCIALES (IMSS INFONAVIT AGUINALDO VACACIONES) - Section 5"


    ''' <summary>
    ''' Splits concept 49 into exempt and taxed parts, capping the exempt part at the minimum wage
    ''' times the sum of the worked, vacation, DPEND and DAGUI day totals, then adds each part to
    ''' the EXEN and PGR1 accumulators.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim ExentoPS As Double
                    Dim Limite_Exento As Double = 0
                    ' The four Double totals are summed and then implicitly converted to Integer,
                    ' which rounds half to even: 14.5 days becomes 14, while 15.5 becomes 16.
                    Dim cuantosDias As Integer = (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DAGUI").Total)
                    ' Example: a minimum wage of 207.44 times 15 days is 3111.6, and the
                    ' truncation on the next line cuts this to a limit of 3111.
                    Limite_Exento = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * cuantosDias
                    Limite_Exento = CDbl(Decimal.Truncate(Limite_Exento))
                    Dim A
                    ' Adds every concept named in the global list onto 49's existing total without
                    ' resetting it first, so each name must exist in the collection and the method
                    ' should run once per calculation.
                    For Each A In gPARAMS02.ConceptosPrevisionSocial
                        .Item("49").Total += .Item(A).Total
                    Next
                    ' Example: a 49 total of 4000 against a limit of 3111 gives 3111 exempt and
                    ' 889 taxed; a total of 2000 stays fully exempt and nothing is taxed.
                    ExentoPS = IIf(.Item("49").Total <= Limite_Exento, .Item("49").Total, Limite_Exento)
                    .Item("EX49").Total = ExentoPS
                    .Item("EXEN").Total += .Item("EX49").Total
                    .Item("PGR1").Total += (.Item("49").Total - .Item("EX49").Total)
                    .Item("49").Exento = ExentoPS
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                End With
            End With
        Catch ex As Exception
            ' Execution continues after the message, so totals updated before the failure keep
            ' their new values.
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets vacation days. A captured entry with a nonzero Cap1 wins. A captured entry with Cap1 of
    ''' 0 leaves the existing total untouched. Without capture, the worker's vacation days are used
    ''' only when positive.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Propiedad
        Try
            Dim cVacaciones As Integer
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DVAC").Capturado Then
                        If .Item("DVAC").Cap1 <> 0 Then
                            .Item("DVAC").Total = .Item("DVAC").Cap1
                        End If
                    Else
                        cVacaciones = mTRABAJADOR.DiasVacaciones
                        If cVacaciones > 0 Then
                            .Item("DVAC").Total = cVacaciones
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets worked days, checking in order: a captured or nonzero Cap1, then a captured concept 50,
    ''' then the worker's days worked minus vacation and DPXP days. DVAC must therefore already be
    ''' set.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Propiedad
        With mTRABAJADOR
            Try
                With mPERIODO
                    With mCONCEPTOS
                        ' When the capture flag is set, Cap1 is taken even if it is 0, so a
                        ' captured zero forces zero worked days.
                        If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                            .Item("DVIG").Total = .Item("DVIG").Cap1
                        ElseIf .Item("50").Capturado Then
                            ' A captured concept 50 fixes the worked days at 15, ignoring the
                            ' worker's own count.
                            .Item("DVIG").Total = 15
                        Else
                            If gPARAMS02.PagoConfianza Then
                                If (mTRABAJADOR.TipoTrabajador.Trim = "CA" Or mTRABAJADOR.TipoTrabajador.Trim = "CAA") And mPERIODO.IsMesFin Then
                                    If mPERIODO.Dias >= 15 And mTRABAJADOR.DiasTrabajados > 15 Then
                                        ' Example: 15 days worked, 3 vacation days and 1 DPXP day
                                        ' give 11.
                                        .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total - .Item("DPXP").Total
                                    Else
                                        .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total - .Item("DPXP").Total
                                    End If
                                Else
                                    .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total - .Item("DPXP").Total
                                End If
                            Else
                                .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total - .Item("DPXP").Total
                            End If
                        End If
                        ' Clamps to 0 here only; the later absence and incapacity steps subtract
                        ' from this total again without clamping.
                        If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & .Clave.Trim & "): " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Sets absence days. A captured Cap1 is added to the worker's own absences, but only the Cap1
    ''' portion is taken out of DVIG. For example, Cap1 2 with 1 recorded absence gives DAUS 3 and
    ''' reduces DVIG from 11 to 9.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Propiedad
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DAUS").Cap1 <> 0 Or .Item("DAUS").Capturado Then
                        .Item("DAUS").Total = .Item("DAUS").Cap1 + mTRABAJADOR.DiasAusentismo
                        .Item("DVIG").Total -= .Item("DAUS").Cap1 ' en el caso de las faltas injustificadas, se le descuentan los dias de fata de la columna total
                    Else
                        ' Without a capture, worked days are left unchanged, and only the worker's
                        ' recorded absences are stored.
                        .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's rest days with no capture override.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Propiedad
        Try
            With mCONCEPTOS
                .Item("DDESC").Total = mTRABAJADOR.DiasDescanso

            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets incapacity days. A captured value is stored and also subtracted from DVIG; otherwise
    ''' the worker's incapacity days are stored and DVIG is left as it is.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Propiedad
        Try
            With mCONCEPTOS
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


    ''' <summary>
    ''' Builds the IMSS employer provision from eight parts. Rates come from the newest dated rate
    ''' row, and the work-risk rate comes from the worker's employer-registration row. Cut-offs are
    ''' set at 25 and 3 times the minimum wage.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    Dim SMDF As Double = gPARAMS02.SalarioMinimoDf
                    Dim TopeA As Double = SMDF * 25
                    Dim TopeB As Double = SMDF * 3

                    Dim cfp, cpp, pdp, crpp, ivp, guard, ivst, retiro, CVP, APINF As Double

                    Dim rSalINM As DataRow()
                    ' The newest rate row dated up to the period's end is used. If there is no
                    ' row, every rate stays 0 and so do the contributions
                    ' that use it.
                    rSalINM = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")

                    If rSalINM.Length > 0 Then
                        With rSalINM(0)
                            cfp = .Item("cfp")
                            cpp = .Item("cpp")
                            pdp = .Item("pdp")
                            crpp = .Item("crpp")
                            ivp = .Item("ivp")
                            guard = .Item("guard")
                            ivst = .Item("ivst")
                            ' These three columns may be DBNull and fall back to 0. The seven read
                            ' above them are assigned directly, so a null in any of them raises an
                            ' error and stops the calculation.
                            retiro = IIf(Not IsDBNull(.Item("retiro")), .Item("retiro"), 0)
                            CVP = IIf(Not IsDBNull(.Item("cvp")), .Item("cvp"), 0)
                            APINF = IIf(Not IsDBNull(.Item("APINF")), .Item("APINF"), 0)
                        End With
                    End If

                    ' Absence and incapacity totals are converted to Integer, rounding half to
                    ' even. Incapacity reduces the days counted in every part, while absences
                    ' reduce the days counted only from the work-risk part on.
                    Dim FALI As Integer = .Item("DAUS").Total
                    Dim dincap As Integer = .Item("DINCAP").Total

                    Dim rPat() As DataRow
                    ' Only the first matching row supplies the work-risk rate. A worker with no
                    ' row gets 0, so RIET comes out as 0.
                    rPat = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
                    Dim rie As Double = 0
                    If rPat.Length > 0 Then
                        rie = rPat(0).Item("RIESGO_TRABAJO")
                    Else
                        rie = 0
                    End If

                    Dim eym, bss, iv, SGAR, RIET, ICVT, APIN As Double
                    Dim ICV As Double

                    ' Based on the minimum wage, not the worker's wage. Example: minimum wage 100,
                    ' 15 period days, 2 incapacity days and cfp 20 give 100 × 13 × 0.20 = 260.
                    eym = SMDF * (mPERIODO.Dias - dincap) * (cfp / 100)

                    ' Charged only on the wage above three minimum wages. Example: integrated wage
                    ' 500 over a cut-off of 300 leaves 200 × 13 days × cpp%.
                    If mTRABAJADOR.SueldoIntegrado > TopeB Then
                        bss = (mTRABAJADOR.SueldoIntegrado - TopeB) * (mPERIODO.Dias - dincap) * (cpp / 100)
                    Else
                        bss = 0
                    End If

                    iv = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - dincap) * (pdp / 100)
                    SGAR = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - dincap) * (crpp / 100)
                    ' Also takes out absence days. Example: 15 days, 2 incapacity days and 1
                    ' absence leave 12 charged days.
                    RIET = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (dincap + FALI)) * (rie / 100)

                    ' At or above 25 minimum wages, the base switches from the integrated wage to
                    ' the minimum wage times ivst.
                    If mTRABAJADOR.SueldoIntegrado >= TopeA Then
                        ICVT = SMDF * ivst * (mPERIODO.Dias - (dincap + FALI)) * (ivp / 100)
                    Else
                        ICVT = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (dincap + FALI)) * (ivp / 100)
                    End If

                    APIN = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (dincap + FALI)) * (guard / 100)

                    ' Applies the same 25-minimum-wage switch to the ICV part using the cvp rate.
                    ' Only ICV from this block feeds the totals below.
                    If mTRABAJADOR.SueldoIntegrado >= TopeA Then
                        ICV = SMDF * ivst * (mPERIODO.Dias - (dincap + FALI)) * (CVP / 100)
                        Dim Dvig As Double = .Item("DVIG").Total
                        Dim DVAC As Double = .Item("DVAC").Total
                        Dim DPEND As Double = .Item("DPEND").Total
                        Dim APINFTA As Double = (APINF / 100)

                    Else
                        ICV = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (dincap + FALI)) * (CVP / 100)
                        Dim Dvig As Double = mTRABAJADOR.SueldoIntegrado
                        Dim DVAC As Double = .Item("DVIG").Total
                        Dim DPEND As Double = .Item("DVAC").Total
                        Dim DAGUI As Double = .Item("DPEND").Total
                        Dim aPIFTA As Double = (APINF / 100)
                    End If

                    ' The ICVT and ICV parts are also stored separately, in addition to being
                    ' included in the PIMSP sum.
                    mCONCEPTOS.Item("PROIV").Total = ICVT
                    mCONCEPTOS.Item("PROCV").Total = ICV
                    mCONCEPTOS.Item("PIMSP").Total = eym + bss + iv + SGAR + RIET + ICVT + APIN + ICV

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Integrated wage times the period days less absences times 0.05. Example: 500 × (15 − 1) ×
    ''' 0.05 = 350. Incapacity days are not taken out.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Propiedad
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim FALI As Integer = .Item("DAUS").Total
                    .Item("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - FALI) * 0.05

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Aguinaldo provision: factor-table aguinaldo days ÷ 365 × (worked + vacation + DPEND days) ×
    ''' daily wage. Example: 15 ÷ 365 × 15 × 300 ≈ 184.93.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)  'Propiedad
        With mTRABAJADOR
            Try
                With mCONCEPTOS
                    Dim provision As Double = 0
                    ' The completed years, + 1: a hire in December with a period ending the
                    ' next January gives antiguedad 1. If no factor row matches the worker type
                    ' and this value, the provision stays 0.
                    Dim antig As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    Dim rTIPSI() As DataRow
                    ' The row must match both the trimmed worker type and the computed antiguedad.
                    ' The first matching row is used.
                    rTIPSI = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antig & "'")
                    If rTIPSI.Length > 0 Then
                        ' CInt keeps the day count whole, but the / operator still divides in
                        ' floating point, so 15 / 365 is not truncated to 0.
                        provision = CInt(rTIPSI(0)("dias_aguinaldo")) / 365 * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                    End If
                    .Item("PROAG").Total = provision

                End With
            Catch ex As Exception
                MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
            End Try
        End With
    End Function


    ''' <summary>
    ''' Uses the same lookup and formula as the aguinaldo provision above, storing the result under
    ''' AGUI instead of PROAG.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)  'Propiedad
        With mTRABAJADOR
            Try
                With mCONCEPTOS
                    Dim provision As Double = 0
                    Dim antig As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    Dim rTIPSI() As DataRow
                    rTIPSI = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antig & "'")
                    If rTIPSI.Length > 0 Then
                        provision = CInt(rTIPSI(0)("dias_aguinaldo")) / 365 * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                    End If
                    .Item("AGUI").Total = provision

                End With
            Catch ex As Exception
                MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
            End Try
        End With
    End Function


    ''' <summary>
    ''' Same day base and daily wage as the aguinaldo provision, but takes the factor row's vacation
    ''' days. Example: 12 ÷ 365 × 15 × 300 ≈ 147.95.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mTRABAJADOR
            Try
                With mCONCEPTOS
                    Dim provision As Double = 0
                    Dim antig As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    Dim rTIPSI() As DataRow
                    rTIPSI = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antig & "'")
                    If rTIPSI.Length > 0 Then
                        provision = CInt(rTIPSI(0)("dias_vacaciones")) / 365 * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                    End If
                    .Item("PVAC").Total = provision

                End With
            Catch ex As Exception
                MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' The vacation provision scaled by the row's premium percentage. Example: 12 vacation days and
    ''' 25% give 12 ÷ 365 × 15 × 300 × 0.25 ≈ 36.99.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)  'Propiedad
        With mTRABAJADOR
            Try
                With mCONCEPTOS
                    Dim provision As Double = 0
                    Dim antig As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    Dim rTIPSI() As DataRow

                    rTIPSI = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antig & "'")
                    If rTIPSI.Length > 0 Then
                        ' Assigning to an Integer rounds a fractional day count half to even
                        ' before the division.
                        Dim VD_DIAS_VACACIONES As Integer = rTIPSI(0)("dias_vacaciones")
                        Dim VD_PORC_PRI_VAC As Double = rTIPSI(0)("porcentaje_prima")
                        provision = VD_DIAS_VACACIONES / 365 * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (VD_PORC_PRI_VAC / 100)
                    End If
                    .Item("PROPV").Total = provision
                End With
            Catch ex As Exception
                MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
            End Try
        End With
    End Function


    ''' <summary>
    ''' Integrated wage times the period days less absences times 0.02. Example: 500 × 14 × 0.02 =
    ''' 140.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Propiedad
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim FALI As Integer = .Item("DAUS").Total
                    Dim tmp As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - FALI) * 0.02
                    .Item("SAR").Total = tmp
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function



#End Region

#Region "TOTALES - Section 6"


    ''' <summary>
    ''' Sums every concept marked with type "P" and the Totaliza flag into PERC. Setting PERC to 0
    ''' first keeps a repeat call from adding onto an earlier sum.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim C As CLS_CONCEPTO
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("PERC").Total = 0
                    For Each C In mCONCEPTOS
                        ' The type code is trimmed before comparing, so padded codes still match;
                        ' a different case does not.
                        If C.TipoConcepto.Trim = "P" And C.Totaliza Then
                            mCONCEPTOS.Item("PERC").Total += C.Total
                        End If
                    Next
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same scheme as the perceptions sum, for concepts of type "D" into DEDU.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Propiedad
        Dim C As CLS_CONCEPTO
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("DEDU").Total = 0
                    For Each C In mCONCEPTOS
                        If C.TipoConcepto.Trim = "D" And C.Totaliza Then
                            mCONCEPTOS.Item("DEDU").Total += C.Total
                        End If
                    Next
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net pay for card or cheque payment types: perceptions minus deductions. Both sums must be
    ''' current first. For any other payment type, CHEQ keeps its previous value.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Propiedad
        Try
            With mTRABAJADOR
                ' The payment type is trimmed and upper-cased, so " tarjeta" and "Cheque" both
                ' match.
                If UCase(.TipoPago.Trim) = "TARJETA" Or UCase(.TipoPago.Trim) = "CHEQUE" Then
                    With mCONCEPTOS
                        .Item("CHEQ").Total = .Item("PERC").Total - .Item("DEDU").Total
                    End With
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For card or cheque payment, subtracts only concepts 51, 59, 65 and REDO from perceptions
    ''' instead of the full deduction total. Example: PERC 10000 with those four summing to 1500
    ''' gives 8500.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Propiedad
        Try
            With mTRABAJADOR
                If UCase(.TipoPago.Trim) = "TARJETA" Or UCase(.TipoPago.Trim) = "CHEQUE" Then
                    With mCONCEPTOS
                        .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                    End With
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Cash payments get the same perceptions-minus-deductions net, stored in TOTA. Card or cheque
    ''' workers leave TOTA unchanged, just as cash workers leave CHEQ unchanged.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Propiedad
        Try
            With mTRABAJADOR
                If UCase(.TipoPago.Trim) = "EFECTIVO" Then
                    With mCONCEPTOS
                        .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                    End With
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function


#End Region


End Class
