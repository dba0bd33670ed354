' Computes payroll concept amounts for one worker in a collection keyed by concept code. Each
' method either takes an operator-captured value (Capturado, Cap1 to Cap3) or derives Total from
' other concepts, the worker's daily salary, period dates and month-to-date accumulations in
' mANUALES, then writes Total, Exento and Gravado back into that collection. p_45 adds to the PSGR
' accumulator, and p_50 and p_56B add to PGR1. d_51_ISPT_ and d_51_ISPT_Proyecta later read those
' accumulators as their tax base, so the accumulating methods have to run first. Each method
' catches its own exceptions and shows them in a message box, so totals written before the failure
' stay in place.
Partial Public Class CLS_CRYSTAL_BELVOTRA
    Implements I_FORMULARIO

#Region "BELVOTRA"


    ''' <summary>
    ''' Folds concepts 44, 44A and 28 into 44Z and zeroes the three sources, so their amount appears
    ''' only under 44Z. In the captured branch the sources are still zeroed and their amounts are
    ''' discarded.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(
        mTRABAJADOR As CLS_TRABAJADORc,
        mPERIODO As CLS_PERIODO,
        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                ' Captured values are tried in order: the first nonzero of Cap1, Cap2 and Cap3
                ' wins. For example, Cap1 = 0 and Cap2 = 500 gives Total 500. If all three are
                ' zero, Total keeps whatever it held before.
                If (.Item("44Z").Capturado = True) Then
                    If (.Item("44Z").Cap1 <> 0) Then

                        .Item("44Z").Total = .Item("44Z").Cap1

                    ElseIf (.Item("44Z").Cap2 <> 0) Then

                        .Item("44Z").Total = .Item("44Z").Cap2

                    ElseIf (.Item("44Z").Cap3 <> 0) Then

                        .Item("44Z").Total = .Item("44Z").Cap3

                    End If
                Else
                    ' For example, 44 = 1000, 44A = 200 and 28 = 50 give 44Z = 1250.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total

                End If

                ' Runs on both branches, so the sources are cleared even when 44Z was captured.
                .Item("44").Total = 0.0
                .Item("44A").Total = 0.0
                .Item("28").Total = 0.0

                ' 44Z gets no exempt or taxed split here; both parts are left at zero.
                .Item("44Z").Exento = 0.0
                .Item("44Z").Gravado = 0.0

            End With

        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept 45 and its exempt part, copies the exempt amount into 49 and EX49, and adds
    ''' the taxed remainder to PSGR for the later tax calculation.
    ''' </summary>
    Public Function p_45_ValesDespensa(
                                        ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try

            With mTRABAJADOR
                ' Inside this inner With, .Item refers to mCONCEPTOS, not to the worker, so worker
                ' members are reached through mTRABAJADOR by name.
                With mCONCEPTOS
                    Dim TotalDiasF As Double
                    Dim TotalAcumuladoDiasF As Double
                    Dim DiasDelMes As Double

                    ' Days worked are DVIG + DVAC + SEPD + DPEND minus (DAUS - DIASO). For
                    ' example, 15 - (2 - 1) = 14.
                    TotalDiasF = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                    TotalDiasF = TotalDiasF - (.Item("DAUS").Total - .Item("DIASO").Total)


                    ' A worker hired inside the period is counted from the hire date through the
                    ' period end, inclusive, and absences are ignored. For example, hired on the
                    ' 10th with the period ending on the 15th gives 5 + 1 = 6 days.
                    If (mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial) _
                            And (mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal) Then
                        TotalDiasF = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    End If

                    With mANUALES

                        ' Applies the same day formula to the month-to-date accumulations.
                        TotalAcumuladoDiasF = .Item("DVIG").AcumuladoMensual + .Item("DVAC").AcumuladoMensual + .Item("SEPD").AcumuladoMensual + .Item("DPEND").AcumuladoMensual

                        TotalAcumuladoDiasF = TotalAcumuladoDiasF - (.Item("DAUS").AcumuladoMensual - .Item("DIASO").AcumuladoMensual)

                    End With

                    DiasDelMes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                    ' The daily reference value comes from UMA_Diario when AplicaUma is the string
                    ' "SI", otherwise from SalarioMinimoDf. The exempt reference at the next line
                    ' uses Exento_UMA instead. IIf returns Object, which is converted to Double.
                    Dim UMAPT45 As Double = IIf(mCONCEPTOS.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim UMAPE45 As Double = IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' Ceiling on the non-captured amount: the reference value times (15 + DPEND)
                    ' days. For example, 100 × 15 = 1500.
                    Dim p_45_GravadoPT As Double = UMAPT45 * (15 + .Item("DPEND").Total)
                    ' The exempt ceiling is 30 reference days less the EX49 already accumulated
                    ' this month, floored at zero. For example, 3000 - 2000 = 1000, while an
                    ' accumulation of 3500 gives -500, which becomes 0.
                    Dim p_45_GravadoPE As Double = UMAPE45 * 30
                    Dim TotalVDLocal As Double = 0.0
                    Dim ExentoMayor As Double

                    p_45_GravadoPE = p_45_GravadoPE - mANUALES.Item("EX49").AcumuladoMensual

                    p_45_GravadoPE = IIf(p_45_GravadoPE <= 0, 0, p_45_GravadoPE)


                    TotalVDLocal = 0.0

                    ' A captured amount uses only Cap1; Cap2 and Cap3 are ignored. The 15-day
                    ' ceiling is not applied to it, but the exempt part is still limited to the
                    ' remaining exempt ceiling.
                    If (.Item("45").Capturado = True) Then
                        If (.Item("45").Cap1 <> 0) Then
                            TotalVDLocal = .Item("45").Cap1
                        Else
                            TotalVDLocal = 0.0
                        End If


                        If (TotalVDLocal > p_45_GravadoPE) Then
                            ExentoMayor = p_45_GravadoPE
                        Else
                            ExentoMayor = TotalVDLocal
                        End If

                    Else

                        ' Only workers whose trimmed CategoriaFactor is "S" get a computed amount.
                        ' For the others TotalVDLocal stays 0, so nothing is written below.
                        If mTRABAJADOR.CategoriaFactor.Trim = "S" Then

                            Dim FactorRelacion As Double
                            FactorRelacion = gPARAMS02.ValesDespensaSp

                            ' For example, salary 300 × 14 days × factor 0.1 = 420. That is under
                            ' the 1500 ceiling, and against an exempt ceiling of 1000 it gives an
                            ' exempt part of 420.
                            TotalVDLocal = mTRABAJADOR.SueldoDiario * TotalDiasF * FactorRelacion

                            If TotalVDLocal > p_45_GravadoPT Then
                                TotalVDLocal = p_45_GravadoPT
                            End If

                            If (TotalVDLocal > p_45_GravadoPE) Then
                                ExentoMayor = p_45_GravadoPE
                            Else
                                ExentoMayor = TotalVDLocal
                            End If

                        End If

                    End If

                    ' Results are written only for a positive amount. Otherwise 45, 49, EX49 and
                    ' PSGR keep their earlier values.
                    If TotalVDLocal > 0.0 Then

                        .Item("45").Total = TotalVDLocal
                        .Item("45").Exento = ExentoMayor
                        .Item("49").Total = ExentoMayor
                        .Item("EX49").Total = ExentoMayor

                        ' Adds only the taxed part, because += accumulates. For example, Total
                        ' 1200 with exempt 1000 adds 200. Running the method twice in one
                        ' calculation adds it twice.
                        .Item("PSGR").Total += (.Item("45").Total - .Item("45").Exento)


                    End If

                End With
            End With
             Exit Function
        Catch ex As Exception

            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Computes concept 45A as fully taxed. The amount is either captured or 10% of salary over the
    ''' days worked, and it is capped at the reference daily value times the days worked. It does
    ''' not add to PSGR or PGR1.
    ''' </summary>
    Public Function p_45A_ComplementoVales(
                                      mTRABAJADOR As CLS_TRABAJADORc,
                                      mPERIODO As CLS_PERIODO,
                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      mSALDOS As CLS_SALDOS_COLLECTION,
                                      mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With mCONCEPTOS

                ' Resets the total first so an earlier value cannot survive when a later step
                ' fails.
                .Item("45A").Total = 0.0

                With mTRABAJADOR
                    ' The worker's basic kardex is loaded before any salary value is read.
                    .LoadKardexBasico()
                End With

                Dim DiasDelMes As Double

                DiasDelMes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                Dim TotalDias As Double

                ' Uses the same day formula as p_45: the worked-day concepts minus (DAUS - DIASO).
                ' Unlike p_45, it has no hire-date override.
                TotalDias = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                TotalDias = TotalDias - (.Item("DAUS").Total - .Item("DIASO").Total)

                Dim TotalAcumuladoDias As Double
                With mANUALES

                    TotalAcumuladoDias = .Item("DVIG").AcumuladoMensual + .Item("DVAC").AcumuladoMensual + .Item("SEPD").AcumuladoMensual + .Item("DPEND").AcumuladoMensual

                    ' Here both the DAUS and the DIASO accumulations are subtracted.
                    TotalAcumuladoDias = TotalAcumuladoDias - (.Item("DAUS").AcumuladoMensual + .Item("DIASO").AcumuladoMensual)

                End With

                Dim ExentoMayor As Double

                Dim UMAPT45 As Double = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' Despite its name, this value is the ceiling on the total, not an exempt amount.
                ' For example, 100 × 14 days = 1400.
                ExentoMayor = UMAPT45 * TotalDias

                Dim TotalVDLocal As Double

                If (.Item("45A").Capturado = True) Then

                    .Item("45A").Total = .Item("45A").Cap1

                Else

                    Dim FactorRelacion As Double
                    FactorRelacion = 0.1
                    ' For example, 300 × 14 × 0.1 = 420, which is under the 1400 ceiling.
                    TotalVDLocal = mTRABAJADOR.SueldoDiario * TotalDias * FactorRelacion

                    .Item("45A").Total = TotalVDLocal

                End If

                ' The ceiling also applies to captured amounts. For example, Cap1 = 2000 is cut to
                ' 1400.
                If .Item("45A").Total > ExentoMayor Then

                    .Item("45A").Total = ExentoMayor

                End If

                ' The whole amount is treated as taxed.
                .Item("45A").Exento = 0.0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Runs only when the global Subsidio_Incap setting is nonzero. Cap1 is multiplied by 40% of
    ''' the daily salary, Cap2 by the full daily salary, and Cap3 is used as a fixed amount, in that
    ''' order of priority. For example, salary 300 with Cap1 = 5 gives 600.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try

            With mCONCEPTOS
                If gPARAMS02.Subsidio_Incap <> 0 Then

                    If (.Item("46").Cap1 <> 0) Then
                        .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                    ElseIf (.Item("46").Cap2 <> 0) Then
                        .Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2
                    ElseIf (.Item("46").Cap3 <> 0) Then
                        .Item("46").Total = .Item("46").Cap3
                    End If

                    ' Setting 1 makes the amount fully taxed and setting 2 makes it fully exempt.
                    ' Any other nonzero setting computes Total but leaves Exento and Gravado as
                    ' they were.
                    If gPARAMS02.Subsidio_Incap = 1 Then
                        .Item("46").Exento = 0.0
                        .Item("46").Gravado = .Item("46").Total
                    End If

                    If gPARAMS02.Subsidio_Incap = 2 Then
                        .Item("46").Exento = .Item("46").Total
                        .Item("46").Gravado = 0.0
                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Takes the first nonzero captured value as the total and adds it to PGR1, so it enters the
    ''' tax base as fully taxed income.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If (.Item("50").Cap1 <> 0) Then

                    .Item("50").Total = .Item("50").Cap1

                ElseIf (.Item("50").Cap2 <> 0) Then

                    .Item("50").Total = .Item("50").Cap2

                ElseIf (.Item("50").Cap3 <> 0) Then

                    .Item("50").Total = .Item("50").Cap3

                End If


                ' Adds even when all captures are zero, using whatever Total already held.
                ' Repeated runs add again.
                .Item("PGR1").Total += .Item("50").Total

                .Item("50").Exento = 0.0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try

    End Function



    ''' <summary>
    ''' Follows the same pattern as p_50 for concept 56B: the first nonzero capture becomes Total,
    ''' it is added to PGR1, and it is fully taxed.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(
                                    mTRABAJADOR As CLS_TRABAJADORc,
                                    mPERIODO As CLS_PERIODO,
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    mSALDOS As CLS_SALDOS_COLLECTION,
                                    mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If (.Item("56B").Cap1 <> 0) Then

                    .Item("56B").Total = .Item("56B").Cap1

                ElseIf (.Item("56B").Cap2 <> 0) Then

                    .Item("56B").Total = .Item("56B").Cap2

                ElseIf (.Item("56B").Cap3 <> 0) Then

                    .Item("56B").Total = .Item("56B").Cap3

                End If


                .Item("PGR1").Total += .Item("56B").Total

                .Item("56B").Exento = 0.0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets 890Z only when it was captured, taking Cap1. Otherwise Total is left untouched, and no
    ''' exempt split or accumulator is updated.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(
                                    mTRABAJADOR As CLS_TRABAJADORc,
                                    mPERIODO As CLS_PERIODO,
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If (.Item("890Z").Capturado = True) Then
                    .Item("890Z").Total = .Item("890Z").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets 590Z to Cap1 only when captured. Otherwise it is left untouched.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try

            With mCONCEPTOS

                If (.Item("590Z").Capturado = True) Then
                    .Item("590Z").Total = .Item("590Z").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes 51B as the extra tax attributable to concepts 08A, 31 and 31A when their Reglamento
    ''' is 86. Each concept's amount is turned into a monthly share, and the tax increase that share
    ''' causes on top of a 30-day salary base gives an effective rate. That rate is then applied to
    ''' the full amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' The first object keeps the tax on the salary alone for the whole method; the second is
        ' recomputed for each concept with its monthly share added.
        Dim oImpuestosSinNominaSinSubsidio As New CLS_IMPUESTOS
        Dim oImpuestosConNominaSinSubsidio As New CLS_IMPUESTOS
        Dim oImpuestosConNominaConSubsidio As New CLS_IMPUESTOS


        Try

            With mCONCEPTOS

                Dim DiasDelMes As Double
                DiasDelMes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                Dim BaseISRNomina As Double

                ' The base is always 30 days of salary, whatever the actual period length.
                BaseISRNomina = mTRABAJADOR.SueldoDiario * 30

                Dim TOTAL_ISR As Double

                Dim PAT86angu As Double
                Dim REGLaux As Double
                Dim diasaux As Double
                Dim BISRCSRSaux As Double
                Dim ISRimputarSALD As Double
                Dim PAT_ISR86 As Double
                Dim ISR_PATR86 As Double

                ISR_PATR86 = 0.0
                TOTAL_ISR = 0.0

                ' The reference tax is computed once, before any concept is examined, and its ISPT
                ' is subtracted from every later result.
                oImpuestosSinNominaSinSubsidio.CalculoReglamento113SinSubsEmp_(BaseISRNomina)
                With mCONCEPTOS

                    ' A captured 51B takes Cap1 and skips the whole derivation.
                    If (.Item("51B").Capturado = True) Then
                        .Item("51B").Total = .Item("51B").Cap1

                    Else


                        ' 08A assigns ISR_PATR86 with = so the sum starts fresh; 31 and 31A then
                        ' add to it.
                        If .Item("08A").Reglamento = 86 Then
                            PAT86angu = .Item("08A").Total
                            ' Monthly share is amount / 365 × 30.4. For example, 3650 gives 304.
                            ' If the tax rises from 1000 to 1060.8, the rate is 60.8 / 304 = 0.2,
                            ' and the tax on 3650 is 730.
                            REGLaux = PAT86angu / 365 * 30.4
                            diasaux = BaseISRNomina + REGLaux
                            oImpuestosConNominaSinSubsidio.CalculoReglamento113SinSubsEmp_(diasaux)
                            BISRCSRSaux = oImpuestosConNominaSinSubsidio.ISPT - oImpuestosSinNominaSinSubsidio.ISPT
                            ' A zero amount gives a zero share, so the division is guarded and the
                            ' concept contributes nothing.
                            If REGLaux <> 0 Then
                                ISRimputarSALD = BISRCSRSaux / REGLaux
                                ISR_PATR86 = PAT86angu * ISRimputarSALD
                            Else
                                ISR_PATR86 = 0.0
                            End If
                        Else
                            ISR_PATR86 = 0.0
                        End If


                        If .Item("31").Reglamento = 86 Then
                            ' For 31 only the non-exempt part (31 minus EX31) is used.
                            PAT86angu = .Item("31").Total - .Item("EX31").Total
                            REGLaux = PAT86angu / 365 * 30.4
                            diasaux = BaseISRNomina + REGLaux
                            oImpuestosConNominaSinSubsidio.CalculoReglamento113SinSubsEmp_(diasaux)
                            BISRCSRSaux = oImpuestosConNominaSinSubsidio.ISPT - oImpuestosSinNominaSinSubsidio.ISPT


                            If REGLaux <> 0 Then
                                ISRimputarSALD = BISRCSRSaux / REGLaux
                                ISR_PATR86 += (PAT86angu * ISRimputarSALD)
                            Else
                                ISR_PATR86 += 0.0
                            End If

                        Else
                            ISR_PATR86 += 0.0
                        End If

                        If .Item("31A").Reglamento = 86 Then
                            PAT86angu = .Item("31A").Total
                            REGLaux = PAT86angu / 365 * 30.4
                            diasaux = BaseISRNomina + REGLaux
                            oImpuestosConNominaSinSubsidio.CalculoReglamento113SinSubsEmp_(diasaux)
                            BISRCSRSaux = oImpuestosConNominaSinSubsidio.ISPT - oImpuestosSinNominaSinSubsidio.ISPT
                            If REGLaux <> 0 Then
                                ISRimputarSALD = BISRCSRSaux / REGLaux
                                ISR_PATR86 += (PAT86angu * ISRimputarSALD)
                            Else
                                ISR_PATR86 += 0.0
                            End If
                        Else
                            ISR_PATR86 += 0.0
                        End If

                        .Item("51B").Total = ISR_PATR86 + PAT_ISR86

                        ' A negative combined result, which occurs when the tax difference is
                        ' negative, is floored at zero.
                        If .Item("51B").Total < 0.0 Then .Item("51B").Total = 0.0

                    End If

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Overridable, so a derived class can replace it. The calculation itself is delegated to
    ''' CalculaISRNominaSegunTabla, and any exception is only shown.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes IMP1 from the tax table and CRED from the credit table, then splits IMP1 - CRED
    ''' into 51 when positive or 51A when negative. At month end it works on the full month's
    ''' accumulated income and subtracts what was already charged. Otherwise it projects the
    ''' period's income to DiasProyecta days and scales the result back to the days worked.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           mANUALES As CLS_COLLECTION_CONCEPTOS
        )
        Dim mTRABAJADORlocal As CLS_TRABAJADORc

        Try
            ' Holds the same worker reference so the catch block can show the worker's key.
            mTRABAJADORlocal = mTRABAJADOR

            With mPERIODO
                With mANUALES
                    ' The innermost With wins, so .Item means mCONCEPTOS here; mANUALES is named
                    ' explicitly except inside its own nested With blocks.
                    With mCONCEPTOS


                        Dim BaseImpuesto As Double
                        Dim CuotaFija As Double
                        Dim TasaExcedente As Double
                        Dim Operacion As Double
                        Dim BaseImpuestoDia As Double
                        Dim ImpAntesSub As Double
                        Dim CuotaTotal As Double
                        Dim TotalDiasF As Double
                        Dim TotalAcumuladoDiasF As Double
                        Dim DiasDelMes As Double

                        Dim numdiasISR As Double = gPARAMS02.DiasProyecta

                        ' This day count adds DIASC and subtracts only DAUS; DIASO is not used
                        ' here.
                        TotalDiasF = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total
                        TotalDiasF = TotalDiasF - .Item("DAUS").Total

                        With mANUALES


                            TotalAcumuladoDiasF = .Item("DVIG").AcumuladoMensual + .Item("SEPD").AcumuladoMensual + .Item("DPEND").AcumuladoMensual + .Item("DVAC").AcumuladoMensual + .Item("DIASC").AcumuladoMensual
                            TotalAcumuladoDiasF = TotalAcumuladoDiasF - .Item("DAUS").AcumuladoMensual

                        End With

                        ' Without positive PGR1 + PSGR, the branch below sets IMP1, SUBS and CRED
                        ' to zero.
                        If .Item("PGR1").Total + .Item("PSGR").Total > 0.0 Then
                            If mPERIODO.IsMesFin = True Then
                                ' At month end the base is the month's accumulated plus current
                                ' PGR1 and PSGR, with no projection. IIf evaluates both branches,
                                ' but Double division by zero yields Infinity or NaN rather than
                                ' an exception, and 0.0 is returned.
                                BaseImpuestoDia = IIf(TotalDiasF > 0.0, mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANUALES.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total, 0.0)
                            Else
                                ' Otherwise the income is projected. For example, current PGR1 =
                                ' 4500 over 15 days with DiasProyecta 30.4 gives 4500 / 15 × 30.4
                                ' = 9120.
                                BaseImpuestoDia = IIf(TotalDiasF > 0.0, (mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANUALES.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total) / TotalDiasF * numdiasISR, 0.0)
                            End If

                            ' A capture on PGR1 replaces both its Total and the base directly,
                            ' with no projection. This happens after the positivity check above.
                            If (.Item("PGR1").Cap1 <> 0) Then

                                .Item("PGR1").Total = .Item("PGR1").Cap1
                                BaseImpuestoDia = .Item("PGR1").Total

                            ElseIf (.Item("PGR1").Cap2 <> 0) Then

                                .Item("PGR1").Total = .Item("PGR1").Cap2
                                BaseImpuestoDia = .Item("PGR1").Total

                            ElseIf (.Item("PGR1").Cap3 <> 0) Then

                                .Item("PGR1").Total = .Item("PGR1").Cap3
                                BaseImpuestoDia = .Item("PGR1").Total

                            End If


                            Dim MiRegistroI As CLS_TABLAS_IMPUESTOS
                            Dim MiRegistroC As CLS_TABLAS_IMPUESTOS
                            Dim MiRegistroS As CLS_TABLAS_IMPUESTOS

                            ' Each table supplies the row returned for the computed base.
                            MiRegistroI = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseImpuestoDia)
                            MiRegistroS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseImpuestoDia)
                            MiRegistroC = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseImpuestoDia)

                            '' Impuesto
                            BaseImpuesto = MiRegistroI.LimiteInferior
                            CuotaFija = MiRegistroI.CuotaFija
                            TasaExcedente = MiRegistroI.Excedente / 100

                            ' Bracket formula: (base - LimiteInferior) × Excedente% + CuotaFija.
                            ' For example, with 7000 as the lower limit, a 20% rate and 500 as the
                            ' fixed fee, 9120 gives 924.
                            ImpAntesSub = (BaseImpuestoDia - BaseImpuesto) * TasaExcedente + CuotaFija

                            ' At month end the tax already accumulated this month is subtracted.
                            ' Otherwise the projected tax is scaled back to the days worked, for
                            ' example 924 / 30.4 × 15 ≈ 455.92.
                            If mPERIODO.IsMesFin = True Then
                                ImpAntesSub = ImpAntesSub - mANUALES.Item("IMP1").AcumuladoMensual
                            Else
                                ImpAntesSub = ImpAntesSub / numdiasISR * TotalDiasF
                            End If

                            .Item("IMP1").Total = ImpAntesSub

                            If .Item("IMP1").Capturado = True Then
                                .Item("IMP1").Total = .Item("IMP1").Cap1
                            End If

                            .Item("SUBS").Total = 0.0

                            '' Cuota Total 
                            CuotaTotal = MiRegistroC.CuotaFija
                            ' At month end the accumulated credit is subtracted and the rest is
                            ' prorated by mPERIODO.Dias. Otherwise the credit is prorated the same
                            ' way as the tax, for example 300 / 30.4 × 15 ≈ 148.03.
                            If mPERIODO.IsMesFin = True Then
                                CuotaTotal = CuotaTotal - mANUALES.Item("CRED").AcumuladoMensual
                                CuotaTotal = CuotaTotal / mPERIODO.Dias * TotalDiasF
                            Else
                                CuotaTotal = CuotaTotal / numdiasISR * TotalDiasF
                            End If

                            .Item("CRED").Total = CuotaTotal

                            If .Item("CRED").Capturado = True Then
                                .Item("CRED").Total = .Item("CRED").Cap1
                            End If

                        Else

                            .Item("IMP1").Total = 0.0
                            .Item("SUBS").Total = 0.0
                            .Item("CRED").Total = 0.0

                        End If

                        ' For example, 455.92 - 148.03 = 307.89 goes to 51. A negative result goes
                        ' to 51A with its sign kept. An exactly zero result sets neither, so both
                        ' keep their earlier values.
                        Operacion = .Item("IMP1").Total - .Item("CRED").Total

                        '' Resultado 
                        If Operacion > 0.0 Then
                            .Item("51").Total = Operacion
                            .Item("51A").Total = 0.0
                        ElseIf Operacion < 0.0 Then
                            .Item("51").Total = 0.0
                            .Item("51A").Total = Operacion
                        End If

                        ' At month end, with positive PERC, this day count adds current and
                        ' accumulated days and subtracts absences and the absolute value of
                        ' DINCAP.
                        If mPERIODO.IsMesFin = True And .Item("PERC").Total > 0.0 Then
                            DiasDelMes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                            Dim AUXdiasCompdeISR As Double = 0.0
                            AUXdiasCompdeISR = AUXdiasCompdeISR + .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total
                            AUXdiasCompdeISR = AUXdiasCompdeISR - (.Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total))
                            With mANUALES
                                AUXdiasCompdeISR = AUXdiasCompdeISR + .Item("DVIG").AcumuladoMensual + .Item("SEPD").AcumuladoMensual + .Item("DPEND").AcumuladoMensual + .Item("DVAC").AcumuladoMensual
                                AUXdiasCompdeISR = AUXdiasCompdeISR - (.Item("DAUS").AcumuladoMensual + IIf(.Item("DINCAP").AcumuladoMensual < 0, .Item("DINCAP").AcumuladoMensual * -1, .Item("DINCAP").AcumuladoMensual))
                            End With

                            ' When a refund applies and IMP1 is negative, 800 gets IMP1 as a
                            ' positive amount. 51A becomes the negated credit, prorated over the
                            ' days of the calendar month.
                            If mTRABAJADOR.Aplica_Dev_ISR = True And .Item("IMP1").Total < 0 Then
                                .Item("800").Total = .Item("IMP1").Total * -1
                                .Item("51").Total = 0.0
                                .Item("51A").Total = (.Item("CRED").Total / DiasDelMes * AUXdiasCompdeISR) * -1
                                If .Item("PERC").Total <= 0.0 Then
                                    .Item("IMP1").Total = 0.0
                                    .Item("CRED").Total = 0.0
                                    .Item("800").Total = 0.0
                                End If
                            ElseIf mTRABAJADOR.Aplica_Dev_ISR = False And .Item("IMP1").Total < 0 Then
                                .Item("IMP1").Total = 0.0
                                .Item("CRED").Total = 0.0
                                .Item("51").Total = 0.0
                                .Item("51A").Total = 0.0
                            End If
                        End If

                        ' The captured 51 is checked first and the captured 51A last, so if both
                        ' are captured, 51 ends at 0 and 51A at its Cap1.
                        If (.Item("51").Capturado = True) Then

                            .Item("51").Total = .Item("51").Cap1
                            .Item("51A").Total = 0.0

                        End If

                        If (.Item("51A").Capturado = True) Then

                            .Item("51").Total = 0.0
                            .Item("51A").Total = .Item("51A").Cap1

                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADORlocal.Clave.Trim & "): " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Computes the tax on the month's projected PGR1 total and spreads what is still owed evenly
    ''' over the runs left in the month. PSGR is not part of this base.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                  mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim mTRABAJADORlocal As CLS_TRABAJADORc

        Try
            mTRABAJADORlocal = mTRABAJADOR

            With mPERIODO
                With mANUALES
                    With mCONCEPTOS

                        Dim BaseImpuesto As Double
                        Dim CuotaFija As Double
                        Dim TasaExcedente As Double
                        Dim Operacion As Double
                        Dim ImpAntesSub As Double
                        Dim CuotaTotal As Double
                        Dim TotalProyecta As Double = 0.0
                        Dim SecuenciasPorMes As Integer

                        ' Counts the current run among the remaining ones. For example, 4 runs in
                        ' the month at run 2 gives 3. A result of zero or less is forced to 1,
                        ' which also prevents division by zero below.
                        SecuenciasPorMes = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                        If SecuenciasPorMes <= 0 Then SecuenciasPorMes = 1

                        If (.Item("PGR1").Capturado = True) Then

                            .Item("PGR1").Total = .Item("PGR1").Cap1
                            TotalProyecta = .Item("PGR1").Total

                        Else

                            ' For example, 2000 × 3 remaining runs + 1500 already accumulated =
                            ' 7500 projected for the month.
                            TotalProyecta = .Item("PGR1").Total * SecuenciasPorMes + mANUALES.Item("PGR1").AcumuladoMensual

                        End If

                        ' Tested after any capture override, so a captured PGR1 of zero also
                        ' clears IMP1, CRED and SUBS.
                        If .Item("PGR1").Total > 0.0 Then

                            Dim MiRegistroI, MiRegistroC, MiRegistroS As CLS_TABLAS_IMPUESTOS

                            MiRegistroI = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(TotalProyecta)
                            MiRegistroS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(TotalProyecta)
                            MiRegistroC = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(TotalProyecta)

                            '' Impuesto
                            If .Item("IMP1").Capturado = True Then
                                .Item("IMP1").Total = .Item("IMP1").Cap1
                            Else
                                BaseImpuesto = MiRegistroI.LimiteInferior
                                CuotaFija = MiRegistroI.CuotaFija
                                TasaExcedente = MiRegistroI.Excedente / 100
                                ImpAntesSub = (TotalProyecta - BaseImpuesto) * TasaExcedente + CuotaFija
                                ' The month's tax minus the tax already charged is what is left to
                                ' charge. For example, 900 - 300 = 600.
                                .Item("IMP1").Total = ImpAntesSub - mANUALES.Item("IMP1").AcumuladoMensual
                            End If

                            If .Item("CRED").Capturado = True Then
                                .Item("CRED").Total = .Item("CRED").Cap1
                            Else
                                '' Cuota Total 
                                CuotaTotal = MiRegistroC.CuotaFija
                                .Item("CRED").Total = CuotaTotal - mANUALES.Item("CRED").AcumuladoMensual
                            End If

                            ' Captured values are also divided. For example, 600 over 3 remaining
                            ' runs gives 200 in this run.
                            .Item("IMP1").Total = .Item("IMP1").Total / SecuenciasPorMes
                            .Item("CRED").Total = .Item("CRED").Total / SecuenciasPorMes

                        Else

                            .Item("IMP1").Total = 0.0
                            .Item("CRED").Total = 0.0
                            .Item("SUBS").Total = 0.0

                        End If

                        ' Same sign split as d_51_ISPT_: positive goes to 51, negative to 51A, and
                        ' zero leaves both as they were.
                        Operacion = .Item("IMP1").Total - .Item("CRED").Total

                        '' Resultado 
                        If Operacion > 0.0 Then
                            .Item("51").Total = Operacion
                            .Item("51A").Total = 0.0
                        ElseIf Operacion < 0.0 Then
                            .Item("51").Total = 0.0
                            .Item("51A").Total = Operacion
                        End If

                        ' Captured results use the first nonzero of Cap1 to Cap3. 51A is checked
                        ' last, so it prevails when both are captured.
                        If (.Item("51").Capturado = True) Then

                            If (.Item("51").Cap1 <> 0) Then

                                .Item("51").Total = .Item("51").Cap1

                            ElseIf (.Item("51").Cap2 <> 0) Then

                                .Item("51").Total = .Item("51").Cap2

                            ElseIf (.Item("51").Cap3 <> 0) Then

                                .Item("51").Total = .Item("51").Cap3

                            End If
                            .Item("51A").Total = 0.0

                        End If

                        If (.Item("51A").Capturado = True) Then
                            If (.Item("51A").Cap1 <> 0) Then

                                .Item("51A").Total = .Item("51A").Cap1

                            ElseIf (.Item("51A").Cap2 <> 0) Then

                                .Item("51A").Total = .Item("51A").Cap2

                            ElseIf (.Item("51A").Cap3 <> 0) Then

                                .Item("51A").Total = .Item("51A").Cap3

                            End If
                            .Item("51").Total = 0.0

                        End If

                    End With
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADORlocal.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Delegates to CalculaISRNominaIncisoCMixto and passes the Operacion string through unchanged.
    ''' Any exception is only shown.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                  mANUALES As CLS_COLLECTION_CONCEPTOS, Operacion As String)

        Try
            CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try

    End Function


#End Region

End Class
