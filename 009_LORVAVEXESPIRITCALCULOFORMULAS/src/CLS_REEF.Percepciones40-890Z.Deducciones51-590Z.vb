' Computes pay and deduction concepts for one worker and period by editing the CLS_CONCEPTO
' entries in mCONCEPTOS, looked up by code, and adding amounts into the running buckets PSGR,
' PGR1, EX44 and 51. Most formulas follow the same steps. If the concept is captured, they take a
' keyed-in Cap value. Otherwise they compute an amount from the paid-day concepts DVIG, DVAC and
' DPEND, the worker's SueldoDiario and the global gPARAMS02 parameters. They then split Total into
' Exento and Gravado. Several formulas read Totals that other concepts hold at call time (DVIG,
' 01, 05, 20, 31, 54, 71), so those have to be filled first to give current results. Each method
' catches its own exceptions, shows them in a MessageBox and returns no value.
Imports System.Windows.Forms
Imports MINETRA
Partial Public Class CLS_REEF
    Implements I_FORMULARIO
    ''' <summary>
    ''' Concept 40 is taken from the first non-zero of Cap1, Cap2 and Cap3 in that order when
    ''' captured, and is computed from paid days otherwise. Exento is then forced to zero so the
    ''' whole amount is taxable. Only mTRABAJADOR and mCONCEPTOS are read; the other parameters only
    ''' match the common formula signature.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' IIf evaluates both parameter values and returns an Object that is converted to
            ' Double. Only the exact text "SI" selects UMA_Diario; any other value selects
            ' SalarioMinimoDf.
            Dim RefsalarioMinimo As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim cPG1 As CLS_CONCEPTO = mCONCEPTOS.Item("40")
            If cPG1.Capturado = True Then
                If cPG1.Cap1 <> 0 Then
                    cPG1.Total = cPG1.Cap1
                ElseIf cPG1.Cap2 <> 0 Then
                    cPG1.Total = cPG1.Cap2
                ElseIf cPG1.Cap3 <> 0 Then
                    cPG1.Total = cPG1.Cap3
                Else
                    cPG1.Total = 0
                End If
            Else
                ' Worked example: a reference of 100 and 10 + 3 + 2 paid days gives (100 * 0.2) *
                ' 15 = 300, which the next step halves to 150.
                Dim Total As Double = (RefsalarioMinimo * 0.2) * (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total)
                ' Both branches halve the amount, so the first letter of TipoTrabajador does not
                ' change the result here. A TipoTrabajador of Nothing makes Trim throw, which
                ' lands in the Catch with Total unchanged.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then
                    cPG1.Total = Total / 2
                Else
                    cPG1.Total = Total / 2
                End If
            End If
            ' Because Exento is zero, Gravado always equals Total for this concept, whether
            ' captured or computed.
            cPG1.Exento = 0
            cPG1.Gravado = cPG1.Total - cPG1.Exento
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 41 repeats the concept 40 logic step for step, including the 20% of reference wage
    ''' per paid day and the halving, and differs only in the concept code read and written.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim RefsalarioMinimo As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim cPG1 As CLS_CONCEPTO = mCONCEPTOS.Item("41")
            If cPG1.Capturado = True Then
                If cPG1.Cap1 <> 0 Then
                    cPG1.Total = cPG1.Cap1
                ElseIf cPG1.Cap2 <> 0 Then
                    cPG1.Total = cPG1.Cap2
                ElseIf cPG1.Cap3 <> 0 Then
                    cPG1.Total = cPG1.Cap3
                Else
                    cPG1.Total = 0
                End If
            Else
                Dim Total As Double = (RefsalarioMinimo * 0.2) * (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total)
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then
                    cPG1.Total = Total / 2
                Else
                    cPG1.Total = Total / 2
                End If
            End If
            cPG1.Exento = 0
            cPG1.Gravado = cPG1.Total - cPG1.Exento
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 42 is limited twice. Total is capped at limiteFA only when computed. The exempt part
    ''' is capped at the monthly allowance still unused, taken from EX42's monthly accumulation. The
    ''' taxable remainder is added into PSGR.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        With mANUALES
                            Dim dias As Integer
                            ' AplicaUma picks the base for the total cap, while the Boolean
                            ' Exento_UMA separately picks the base for the exempt allowance, so
                            ' the two can use different references.
                            Dim RefsalarioMinimo As Double = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim refExentoUMA As Double = IIf(mCONCEPTOS.Item("42").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' Worked example: with a reference of 100, 100 * 30 * 10 * 0.13 =
                            ' 3900, and halving gives a per-call cap of 1950.
                            Dim limiteFA As Double = (RefsalarioMinimo * 30 * 10) * 0.13 ''concepto fijo 642/631
                            limiteFA = limiteFA / 2
                            Dim Exentoa As Double = ((refExentoUMA * 30 * 10) * 0.13) ''concepto 671
                            ' The leading dot binds to the innermost With, which is mANUALES, so
                            ' this reads EX42's monthly accumulation from the annual collection
                            ' and not from mCONCEPTOS. For example, 3900 - 1000 already exempted
                            ' leaves 2900.
                            Exentoa = Exentoa - .Item("EX42").AcumuladoMensual
                            ' A month whose exempt allowance is already used up gives 0 instead of
                            ' a negative exemption.
                            Exentoa = IIf(Exentoa <= 0, 0, Exentoa)
                            dias = mPERIODO.Dias
                            Dim Porcentaje As Double, Total As Double
                            ' The captured path reads only Cap1, ignores Cap2 and Cap3, and does
                            ' not apply limiteFA; only the exempt cap applies.
                            If mCONCEPTOS.Item("42").Capturado = True Then
                                If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                                    Total = mCONCEPTOS.Item("42").Cap1
                                Else
                                    Total = 0
                                End If
                                If Total > Exentoa Then
                                    mCONCEPTOS.Item("42").Exento = Exentoa
                                Else
                                    mCONCEPTOS.Item("42").Exento = Total
                                End If
                            Else
                                ' In the computed path the sum of paid-day totals replaces
                                ' mPERIODO.Dias. The Double sum is converted to Integer, which
                                ' rounds to the nearest whole number.
                                dias = (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total)
                                ' Only a type starting with "S" uses FondoAhorroSp; every other
                                ' value, including an empty type, uses FondoAhorroCp.
                                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                    Porcentaje = gPARAMS02.FondoAhorroSp
                                Else
                                    Porcentaje = gPARAMS02.FondoAhorroCp
                                End If
                                ' Worked example: SueldoDiario 500 * 15 days * 0.13 = 975, which
                                ' is under a 1950 cap; with 2900 exempt available, all 975 is
                                ' exempt.
                                Total = (mTRABAJADOR.SueldoDiario * dias) * Porcentaje
                                If Total > limiteFA Then Total = limiteFA
                                If Total > Exentoa Then
                                    mCONCEPTOS.Item("42").Exento = Exentoa
                                Else
                                    mCONCEPTOS.Item("42").Exento = Total
                                End If
                            End If
                            mCONCEPTOS.Item("42").Total = Total
                            mCONCEPTOS.Item("EX42").Total = mCONCEPTOS.Item("42").Exento
                            ' PSGR is added to rather than assigned, so calling this twice in one
                            ' run adds the taxable part twice.
                            mCONCEPTOS.Item("PSGR").Total += (mCONCEPTOS.Item("42").Total - mCONCEPTOS.Item("EX42").Total) 'gravado
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For concept 42A, a captured entry uses the first non-zero Cap. Without capture, Total keeps
    ''' whatever it already holds.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS.Item("42A")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
                ' Exento and Gravado are both zeroed whatever Total is, so this concept
                ' contributes to neither split.
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' For concept 44, a captured entry uses the first non-zero Cap. Otherwise the amount is the
    ''' balance of saldo "54". The whole amount is exempt and is added into EX44.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        ' With no Else, a captured concept with all three Caps at zero keeps its
                        ' previous Total.
                        .Total = .Cap3
                    End If
                Else
                    ' The lookup result is checked for Nothing before Saldo is read, so a missing
                    ' balance leaves Total unchanged instead of throwing.
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                    End If
                End If
                ' Exento equals Total, so Gravado is always zero and EX44 grows by the full
                ' amount.
                .Exento = .Total
                .Gravado = .Total - .Exento
                mCONCEPTOS.Item("EX44").Total += .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Concept 44A mirrors concept 44. It reads the same saldo "54" and adds into the same EX44
    ''' bucket, so when both run in one period EX44 receives that balance from each.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("44A")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    End If
                Else
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                    End If
                End If
                .Exento = .Total
                .Gravado = .Total - .Exento
                mCONCEPTOS.Item("EX44").Total += .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' For concept 43, a captured entry uses the first non-zero Cap. Otherwise Total comes from
    ''' annual figures of concepts 54 and 71. Exento and Gravado are not touched here.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS.Item("43")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Division binds before subtraction, so this is the annual accumulation of 54
                    ' minus half of 71's Total. For example, 1000 - 200 / 2 = 900.
                    .Total = (mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Concept 43A uses the same formula as concept 43, including the same concepts 54 and 71, and
    ''' writes the result into 43A.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS.Item("43A")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Total = (mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Concept 45 is computed on month-end periods or when captured. Other periods use the
    ''' ValesDespensaCp percentage of wage concepts. The result is capped by a monthly limit, and
    ''' the exempt part is capped by the EX49 allowance still unused. Nothing is written unless the
    ''' result is positive.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        With mANUALES
                            ' On a month-start period, Exit Try leaves the method before any
                            ' concept is changed.
                            If mPERIODO.IsMesInicio Then Exit Try
                            ' Paid days of this period plus days already accumulated this month
                            ' (DiasCinco) make up the month's day count for the "S" formula.
                            Dim diasPagados As Integer = (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total)

                            Dim DiasCinco As Integer = (mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual)

                            ''calcula dias del mes
                            Dim dias As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                            ' Wage concepts 01, 05 and 20 already accumulated this month are added
                            ' to this period's amounts in the percentage formulas.
                            Dim acumuladoQcena As Double = (mANUALES.Item("01").AcumuladoMensual + mANUALES.Item("05").AcumuladoMensual + mANUALES.Item("20").AcumuladoMensual)

                            ' Hire dates on or between FechaInicial and FechaFinal count as inside
                            ' the period. Month-to-date days and wages are then ignored because
                            ' they cannot belong to this worker.
                            If DateTime.Compare(mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial) >= 0 And _
                               DateTime.Compare(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) <= 0 Then
                                ''si ingreso dentro del periodo
                                DiasCinco = 0
                                acumuladoQcena = 0
                            End If
                            Dim RefsalarioMinimo As Double = IIf(mCONCEPTOS.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) ''recalcular para IMSS 2012
                            Dim refExentoUMA As Double = IIf(mCONCEPTOS.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' With a reference of 100, the total cap is 100 * 30 = 3000 before
                            ' Redondea.
                            Dim limiteVales As Double = (RefsalarioMinimo * 30)
                            limiteVales = Redondea(limiteVales)
                            Dim Exento2se As Double = (refExentoUMA * 30)
                            ' The leading dot refers to mANUALES (innermost With), so the exempt
                            ' allowance left is 30 reference days minus EX49's monthly
                            ' accumulation, floored at zero.
                            Exento2se = Exento2se - .Item("EX49").AcumuladoMensual
                            Exento2se = IIf(Exento2se <= 0, 0, Exento2se)
                            Exento2se = Redondea(Exento2se)
                            Dim Porcentaje As Double, Total As Double = 0, ExentoVales As Double
                            ' A captured value is honoured in any period, while the day- and
                            ' wage-based formulas run only when IsMesFin is true.
                            If mPERIODO.IsMesFin Or mCONCEPTOS.Item("45").Capturado Then
                                If mCONCEPTOS.Item("45").Capturado = True Then
                                    ' The captured Cap1 is not passed through Redondea and is not
                                    ' capped by limiteVales; only the exempt cap applies.
                                    Total = mCONCEPTOS.Item("45").Cap1
                                    If Total > Exento2se Then
                                        ExentoVales = Exento2se
                                    Else
                                        ExentoVales = Total
                                    End If
                                Else
                                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" And mPERIODO.IsMesFin Then
                                        Porcentaje = gPARAMS02.ValesDespensaSp
                                        ' Worked example: reference 100, percentage 0.4 and 15 +
                                        ' 15 days gives (100 * 0.4 / 30) * 30 = 40.
                                        Total = (RefsalarioMinimo * Porcentaje / 30) * (diasPagados + DiasCinco)
                                    ElseIf Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And mPERIODO.IsMesFin Then
                                        Porcentaje = gPARAMS02.ValesDespensaCp
                                        Total = (mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("05").Total + mCONCEPTOS.Item("20").Total + acumuladoQcena) * Porcentaje
                                    End If
                                    ' A type starting with neither "S" nor "C" leaves Total at 0,
                                    ' so the concept is not written below.
                                    Total = Redondea(Total)
                                    If Total > limiteVales Then Total = limiteVales
                                    If Total > Exento2se Then
                                        ExentoVales = Exento2se
                                    Else
                                        ExentoVales = Total
                                    End If
                                End If
                            Else
                                ' Outside month end, every worker type uses ValesDespensaCp on
                                ' wages. A percentage of zero or below skips the calculation
                                ' entirely.
                                Porcentaje = gPARAMS02.ValesDespensaCp
                                If Porcentaje > 0 Then
                                    Total = (mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("05").Total + mCONCEPTOS.Item("20").Total + acumuladoQcena) * Porcentaje
                                    Total = Redondea(Total)
                                    If Total > limiteVales Then Total = limiteVales
                                    If Total > Exento2se Then
                                        ExentoVales = Exento2se
                                    Else
                                        ExentoVales = Total
                                    End If
                                End If
                            End If
                            ' When Total is not positive, 45 and EX49 keep their previous values
                            ' and PSGR is not changed. When it is positive, the taxable part is
                            ' added into PSGR.
                            If Total > 0 Then
                                mCONCEPTOS.Item("45").Total = Total
                                mCONCEPTOS.Item("EX49").Total = ExentoVales
                                mCONCEPTOS.Item("45").Exento = ExentoVales
                                mCONCEPTOS.Item("PSGR").Total += (mCONCEPTOS.Item("45").Total - mCONCEPTOS.Item("45").Exento) 'gravado
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            ' The worker's Clave is included in the message because this formula runs per worker
            ' and failures need to be traced to one.
            MessageBox.Show("p_45_ValesDespensa_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For concept 45A, a captured entry takes Cap1; otherwise Total is kept. In both cases Total
    ''' is added into PGR1 and treated as fully taxable.
    ''' </summary>
    Public Function p_45A_COMPLEMENTO_VALES(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("45A").Capturado = True Then
                    .Item("45A").Total = .Item("45A").Cap1
                End If
                ' This addition happens even without capture, so any Total left from earlier is
                ' added again.
                .Item("PGR1").Total += .Item("45A").Total
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_COMPLEMENTO_VALES : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 46 runs only when gPARAMS02.Subsidio_Incap is non-zero. The value 1 makes the amount
    ''' fully taxable and 2 makes it fully exempt; any other non-zero value leaves Exento and
    ''' Gravado as they were.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If gPARAMS02.Subsidio_Incap Then
                        ' Cap1 counts days paid at 40% of salary. For example, 500 * 0.4 * 3 days
                        ' = 600. Cap2 counts days at full SueldoDiario, and Cap3 is a direct
                        ' amount. If all are zero, Total is unchanged.
                        If mCONCEPTOS.Item("46").Cap1 <> 0 Then
                            mCONCEPTOS.Item("46").Total = (.SueldoDiario * 0.4) * mCONCEPTOS.Item("46").Cap1
                        ElseIf mCONCEPTOS.Item("46").Cap2 <> 0 Then
                            mCONCEPTOS.Item("46").Total = (.SueldoDiario) * mCONCEPTOS.Item("46").Cap2
                        ElseIf mCONCEPTOS.Item("46").Cap3 <> 0 Then
                            mCONCEPTOS.Item("46").Total = mCONCEPTOS.Item("46").Cap3
                        End If
                        If gPARAMS02.Subsidio_Incap = 1 Then
                            mCONCEPTOS.Item("46").Exento = 0
                            mCONCEPTOS.Item("46").Gravado = mCONCEPTOS.Item("46").Total
                        End If
                        If gPARAMS02.Subsidio_Incap = 2 Then
                            mCONCEPTOS.Item("46").Exento = mCONCEPTOS.Item("46").Total
                            mCONCEPTOS.Item("46").Gravado = 0
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 50 ignores Capturado and uses the first non-zero Cap. Its Total, whether new or
    ''' previous, is added into PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If
                .Item("PGR1").Total += .Item("50").Total
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 890Z is set only when captured, from Cap1 alone; Exento, Gravado and the buckets are
    ''' left untouched.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("890Z").Capturado Then
                    .Item("890Z").Total = .Item("890Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Deduction 590Z follows the same rule as 890Z: Cap1 replaces Total only when captured, and
    ''' nothing else changes.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("590Z").Capturado Then
                    .Item("590Z").Total = .Item("590Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds the ISR attributed to the taxable part of concept 31 into deduction 51. The marginal
    ''' tax rate is taken from a monthly salary base with a month's share of that amount added, then
    ''' applied to the whole taxable amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim imp1 As New CLS_IMPUESTOS
        Dim imp2 As New CLS_IMPUESTOS
        Dim imp3 As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS
                Dim DiasMes As Integer
                Dim totImpacto As Double = 0
                Dim totImp As Double
                Dim totBase As Double
                Dim impactoDiario As Double
                Dim totNvoISR As Double
                ' The monthly base uses the calendar days in FechaInicial's month. For example,
                ' 500 * 31 = 15500, and its ISPT is the reference before the extra amount.
                DiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim Base1 As Double = mTRABAJADOR.SueldoDiario * DiasMes
                imp1.CalculoReglamento113SinSubsEmp_(Base1)
                ' Only a concept 31 with Reglamento 86 produces an impact; otherwise 0 is added to
                ' 51.
                If .Item("31").Reglamento = 86 Then
                    Dim ptu As Double = .Item("31").Total - .Item("EX31").Total
                    ' Evaluated left to right as (ptu / 365) * 30.4. For example, 3650 gives 304
                    ' added to the base.
                    totImp = (ptu / 365 * 30.4)
                    totBase = Base1 + totImp
                    imp2.CalculoReglamento113SinSubsEmp_(totBase)
                    totNvoISR = imp2.ISPT - imp1.ISPT
                    ' The check keeps a zero monthly share from being used as a divisor. Worked
                    ' example: if ISPT rises by 30.4 on 304, the rate is 0.1 and 3650 * 0.1 = 365
                    ' is added.
                    If totImp <> 0 Then
                        impactoDiario = totNvoISR / totImp
                        totImpacto = ptu * impactoDiario
                    Else
                        totImpacto = 0
                    End If
                Else
                    totImpacto = 0
                End If
                ' Deduction 51 is added to rather than replaced, so it keeps any ISR already
                ' placed there.
                .Item("51").Total += totImpacto
            End With
        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Delegates ISR on the payroll to MOD_FUNCIONES.CalculaISRNominaSegunTabla with the same three
    ''' arguments and only adds error display. Being Overridable, a derived class can swap the tax
    ''' calculation.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function
End Class
