' Computes the vacation premium (concept 21) and a set of other perceptions (21A through 29B) for
' one employee and period, writing Total, Exento and Gravado onto entries of the concept
' collection passed in. p_21_PRIMA_VACACIONAL_ is the entry point for concept 21: it either prices
' a captured value itself or hands off to the proportional, anniversary or captured variant,
' chosen by company key, CategoriaFactor and gPARAMS02.TipoPrimaVacacional. The variants share one
' exemption rule. The ceiling is 15 times GetSalarioMinimo_, reduced by the year's accumulated
' EX21. The taxable excess goes into PGR1 and the exempt part into EXEN. PGR1 and EXEN are added
' to rather than set, so each method must run once per calculation, after the concepts it reads
' (20, 20A, and the day counters used by 27). Every method catches its own exceptions, shows them
' in a message box and returns without rethrowing, so a failure leaves the collection partly
' updated.
Option Explicit On
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_FUNCIONES
Imports ConsoftLogic.ConsoftFramework
Partial Public Class CLS_CRYSTAL
    Implements I_FORMULARIO

#Region "DEFINICION OBJETOS FORMULARIO"
    ''' <summary>
    ''' Entry point for concept 21. A captured entry is priced here: Cap1 as days at SueldoDiario
    ''' times the f_pvaca percentage, otherwise Cap2 as a plain amount, otherwise zero. That amount
    ''' is then split into exempt and taxable parts. An uncaptured entry is delegated to one of the
    ''' variant methods, which do their own split and EXEN accumulation.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim P As CLS_PERIODO = mPERIODO
            Dim PA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            ' Exemption ceiling: 15 times the value GetSalarioMinimo_ returns for this employee
            ' and period; for example a value of 200 gives 3000.
            Dim mSMGD As Double = GetSalarioMinimo_(T, P) * 15

            If C.Item("21").Capturado Then
                If C.Item("21").Cap1 <> 0 Then
                    ' Cap1 counts days; for example 6 days, SueldoDiario 500 and f_pvaca 25 give 6
                    ' * 500 * 0.25 = 750.
                    C.Item("21").Total = C.Item("21").Cap1 * T.SueldoDiario * (T.f_pvaca / 100)
                ElseIf C.Item("21").Cap2 <> 0 Then
                    C.Item("21").Total = C.Item("21").Cap2
                Else
                    C.Item("21").Total = 0
                End If

                ' With annual totals only the part of the ceiling EX21 has not yet used stays exempt.
                If PA IsNot Nothing AndAlso Not P.IsAnioInicio Then
                    ' Clamped at zero below, so an annual EX21 above the ceiling never gives a
                    ' negative exemption; for example a ceiling of 3000 with 2500 already used
                    ' leaves 500.
                    mSMGD = mSMGD - PA.Item("EX21").AcumuladoAnual
                    If mSMGD < 0 Then
                        mSMGD = 0
                    End If
                End If

                ' A zero total skips the split entirely, leaving EX21, Exento and Gravado as they
                ' were.
                If C.Item("21").Total <> 0 Then
                    If mSMGD > C.Item("21").Total Then
                        C.Item("EX21").Total = C.Item("21").Total
                        C.Item("PGR1").Total += (C.Item("21").Total - mSMGD)
                        C.Item("21").Exento = C.Item("21").Total
                        C.Item("21").Gravado = C.Item("21").Total - C.Item("21").Exento
                    Else
                        ' Continuing the example, a total of 750 against the 500 left fails the
                        ' strict test above, so EX21 and Exento become 500 and Gravado 250.
                        C.Item("EX21").Total = mSMGD
                        C.Item("21").Exento = mSMGD
                        C.Item("21").Gravado = C.Item("21").Total - C.Item("21").Exento
                    End If
                End If
            Else
                ' Company "003" reaches a variant only through this test, and only for
                ' CategoriaFactor "C"; any other category of that company gets no uncaptured
                ' premium from this method.
                If T.ClaveCompania.Trim = "003" And T.CategoriaFactor.Trim = "C" Then
                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(T, P, C, PA)
                End If

                If T.ClaveCompania.Trim <> "003" Then
                    ' Any TipoPrimaVacacional other than "P", "A" or "C" leaves concept 21
                    ' untouched.
                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(T, P, C, PA)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(T, P, C, PA)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                        p_21_PRIMA_VACACIONAL_CAPTURADA_(T, P, C, PA)
                    End If
                End If
            End If
        Catch ex As Exception
            ' The error is shown and swallowed; the Function returns Nothing either way, so
            ' callers get no failure signal.
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional premium. By default it is a share of what concepts 20 and 20A already hold, so
    ''' those must be computed before this runs. The anniversary method also routes company "003"
    ''' with CategoriaFactor "S" here.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim P As CLS_PERIODO = mPERIODO
            Dim PA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim EXA As CLS_CONCEPTO
            Dim mExento As Double
            Dim mSMGD As Double = GetSalarioMinimo_(T, P) * 15

            ' Captured values take precedence in the order Cap1 (days), Cap2 (amount), Cap3
            ' (percent of 20 plus 20A); the first nonzero one wins.
            If C.Item("21").Capturado Then
                If C.Item("21").Cap1 <> 0 Then
                    C.Item("21").Total = C.Item("21").Cap1 * T.SueldoDiario * (T.f_pvaca / 100)
                ElseIf C.Item("21").Cap2 <> 0 Then
                    C.Item("21").Total = C.Item("21").Cap2
                ElseIf C.Item("21").Cap3 <> 0 Then
                    ' For example, 20 and 20A totalling 4000 with Cap3 = 30 give 1200.
                    C.Item("21").Total = (C.Item("20").Total + C.Item("20A").Total) * (C.Item("21").Cap3 / 100)
                Else
                    C.Item("21").Total = 0
                End If
            Else
                ' Uncaptured: f_pvaca percent of 20 plus 20A; for example 4000 at 25 gives 1000.
                C.Item("21").Total = (C.Item("20").Total + C.Item("20A").Total) * (T.f_pvaca / 100)
                ' Cap1 is set to the combined Cap1 of 20 and 20A, matching the days meaning Cap1
                ' has in the captured branch.
                C.Item("21").Cap1 = C.Item("20").Cap1 + C.Item("20A").Cap1
            End If

            ' With annual totals available, the remaining exemption is the ceiling less EX21's
            ' AcumuladoAnual. In a period flagged IsAnioInicio the whole ceiling applies instead.
            If PA IsNot Nothing Then
                EXA = PA.Item("EX21")
                If P.IsAnioInicio Then
                    mExento = mSMGD
                Else
                    mExento = mSMGD - EXA.AcumuladoAnual
                End If
                If mExento < 0 Then
                    mExento = 0
                End If

                ' The test is strict: when the remainder equals the total, the else branch runs,
                ' giving the same exempt amount and adding zero to PGR1.
                If mExento > C.Item("21").Total Then
                    C.Item("EX21").Total = C.Item("21").Total
                    C.Item("21").Exento = C.Item("21").Total
                    C.Item("21").Gravado = C.Item("21").Total - C.Item("21").Exento
                Else
                    C.Item("EX21").Total = mExento
                    C.Item("PGR1").Total += (C.Item("21").Total - mExento)
                    C.Item("21").Exento = mExento
                    C.Item("21").Gravado = C.Item("21").Total - C.Item("21").Exento
                End If
            ElseIf mSMGD > C.Item("21").Total And C.Item("21").Total > 0 Then
                C.Item("EX21").Total = C.Item("21").Total
                C.Item("PGR1").Total += (C.Item("21").Total - mSMGD)
                C.Item("21").Exento = C.Item("21").Total
                C.Item("21").Gravado = C.Item("21").Total - C.Item("21").Exento
            Else
                ' Reached without annual totals when Total is not positive or is at least the
                ' ceiling; the full ceiling is recorded as EX21 and Exento.
                C.Item("EX21").Total = mSMGD
                C.Item("21").Exento = mSMGD
                C.Item("21").Gravado = C.Item("21").Total - C.Item("21").Exento
            End If

            ' EX21 feeds the running EXEN total, so calling this method twice in one calculation
            ' counts the exemption twice.
            C.Item("EXEN").Total += C.Item("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Anniversary premium: pays f_vaca days of premium in the period that contains the hire
    ''' anniversary. Company "003" with CategoriaFactor "S" is sent to the proportional method
    ''' instead.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim C As CLS_COLLECTION_CONCEPTOS
        Dim T As CLS_TRABAJADORc
        Dim P As CLS_PERIODO
        Dim PA As CLS_COLLECTION_CONCEPTOS
        Dim EXA As CLS_CONCEPTO
        Dim mFechaIngreso As Date
        Dim mAniversario As Date
        Dim mDiasVacaciones As Integer = 0
        Dim mPorcPrima As Integer = 0
        Try
            C = mCONCEPTOS
            T = mTRABAJADOR
            P = mPERIODO
            PA = mCONCEPTOSANUALES

            ' The proportional method adds to EXEN itself; the EXEN step at the end of this method
            ' sits in the Else, so it does not run a second time for the delegated case.
            If T.ClaveCompania.Trim = "003" And T.CategoriaFactor = "S" Then
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(T, P, C, PA)
            Else
                Dim mExento As Double
                Dim mSMGD As Double = GetSalarioMinimo_(T, P) * 15
                Dim mDias As Integer

                ' A FechaIngreso equal to Date.MinValue is treated as unset, and FechaAlta is used
                ' instead.
                mFechaIngreso = CDate(IIf(T.FechaIngreso = Date.MinValue, T.FechaAlta, T.FechaIngreso))
                mDiasVacaciones = T.f_vaca
                mPorcPrima = T.f_pvaca

                ' Pays only when the employee was hired before the period starts and this year's
                ' anniversary falls between FechaInicial and FechaFinal. The anniversary year
                ' comes from the period.
                mAniversario = DateSerial(P.FechaInicial.Year, mFechaIngreso.Month, mFechaIngreso.Day)
                ' For a period crossing the year end with a hire month early in the year, the
                ' anniversary in the start year is already past, so the end year is tried.
                ' DateSerial rolls an invalid day forward, so a leap-day hire date lands on the
                ' first of March in other years.
                If mAniversario < P.FechaInicial Then
                    mAniversario = DateSerial(P.FechaFinal.Year, mFechaIngreso.Month, mFechaIngreso.Day)
                End If
                If mFechaIngreso < P.FechaInicial And P.FechaInicial <= mAniversario And P.FechaFinal >= mAniversario Then
                    ' For example f_vaca 12, SueldoDiario 500 and f_pvaca 25 give 1500, and Cap1
                    ' keeps the 12 days.
                    C.Item("21").Total = mDiasVacaciones * T.SueldoDiario * (mPorcPrima / 100)
                    C.Item("21").Cap1 = mDiasVacaciones

                    ' Company "009" turns the amount into a per-day rate over 365 days, kept in
                    ' Cap3, and multiplies it by the day count mDias.
                    If T.ClaveCompania.Trim = "009" Then
                        C.Item("21").Cap3 = C.Item("21").Total / 365
                        mDias = DateDiff(DateInterval.Day, CDate("16/01/2014"), mAniversario) And (P.FechaFinal >= mAniversario)
                        C.Item("21").Total = C.Item("21").Cap3 * mDias
                    End If

                    ' With annual totals, the split matches the proportional method. Without them,
                    ' a total at or above the ceiling is exempt up to the ceiling with the excess
                    ' added to PGR1, and a smaller total is fully exempt.
                    If PA IsNot Nothing Then
                        EXA = PA.Item("EX21")
                        If P.IsAnioInicio Then
                            mExento = mSMGD
                        Else
                            mExento = mSMGD - EXA.AcumuladoAnual
                        End If
                        If mExento < 0 Then
                            mExento = 0
                        End If

                        If mExento > C.Item("21").Total Then
                            C.Item("EX21").Total = C.Item("21").Total
                            C.Item("21").Exento = C.Item("21").Total
                            C.Item("21").Gravado = C.Item("21").Total - C.Item("21").Exento
                        Else
                            C.Item("EX21").Total = mExento
                            C.Item("PGR1").Total += (C.Item("21").Total - mExento)
                            C.Item("21").Exento = mExento
                            C.Item("21").Gravado = C.Item("21").Total - C.Item("21").Exento
                        End If
                    ElseIf C.Item("21").Total >= mSMGD Then
                        C.Item("EX21").Total = mSMGD
                        C.Item("PGR1").Total += (C.Item("21").Total - mSMGD)
                        C.Item("21").Exento = mSMGD
                        C.Item("21").Gravado = C.Item("21").Total - C.Item("21").Exento
                    Else
                        C.Item("EX21").Total = C.Item("21").Total
                        C.Item("21").Exento = C.Item("21").Total
                        C.Item("21").Gravado = C.Item("21").Total - C.Item("21").Exento
                    End If
                End If

                ' Placed after the anniversary test, so it runs in every non-delegated call and
                ' adds whatever EX21.Total holds at that point.
                C.Item("EXEN").Total += C.Item("EX21").Total
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured premium variant, used when TipoPrimaVacacional is "C". Total is recomputed only
    ''' when the entry is captured or Cap3 is nonzero; otherwise the existing Total is split as it
    ''' stands.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim P As CLS_PERIODO = mPERIODO
            Dim PA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim EXA As CLS_CONCEPTO
            Dim mSMGD As Double = GetSalarioMinimo_(T, P) * 15

            If C.Item("21").Capturado Or Not (C.Item("21").Cap3 = 0) Then
                ' Here Cap2 is a percentage, not an amount: Cap1 6 days, SueldoDiario 500 and Cap2
                ' 25 give 750. Cap3 is a plain amount, used when Cap1 or Cap2 is zero. If neither
                ' case applies, Total keeps its prior value.
                If C.Item("21").Cap1 <> 0 AndAlso C.Item("21").Cap2 <> 0 Then
                    C.Item("21").Total = C.Item("21").Cap1 * T.SueldoDiario * (C.Item("21").Cap2 / 100)
                ElseIf C.Item("21").Cap3 <> 0 Then
                    C.Item("21").Total = C.Item("21").Cap3
                End If
            End If

            Dim mExento As Double
            ' Same exemption split as the proportional method: ceiling less annual EX21 unless
            ' IsAnioInicio, clamped at zero, with the taxable excess added to PGR1.
            If PA IsNot Nothing Then
                EXA = PA.Item("EX21")
                If P.IsAnioInicio Then
                    mExento = mSMGD
                Else
                    mExento = mSMGD - EXA.AcumuladoAnual
                End If
                If mExento < 0 Then
                    mExento = 0
                End If

                If mExento > C.Item("21").Total Then
                    C.Item("EX21").Total = C.Item("21").Total
                    C.Item("21").Exento = C.Item("21").Total
                    C.Item("21").Gravado = C.Item("21").Total - C.Item("21").Exento
                Else
                    C.Item("EX21").Total = mExento
                    C.Item("PGR1").Total += (C.Item("21").Total - mExento)
                    C.Item("21").Exento = mExento
                    C.Item("21").Gravado = C.Item("21").Total - C.Item("21").Exento
                End If
            ElseIf mSMGD > C.Item("21").Total And C.Item("21").Total > 0 Then
                C.Item("EX21").Total = C.Item("21").Total
                C.Item("PGR1").Total += (C.Item("21").Total - mSMGD)
                C.Item("21").Exento = C.Item("21").Total
                C.Item("21").Gravado = C.Item("21").Total - C.Item("21").Exento
            Else
                C.Item("EX21").Total = mSMGD
                C.Item("21").Exento = mSMGD
                C.Item("21").Gravado = C.Item("21").Total - C.Item("21").Exento
            End If

            C.Item("EXEN").Total += C.Item("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Premium from a prior fiscal year, fully taxable. A captured entry takes Cap1 as the amount.
    ''' An uncaptured one keeps whatever Total it already holds and still adds it to PGR1.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If C.Item("21A").Capturado Then
                C.Item("21A").Total = C.Item("21A").Cap1
            End If

            C.Item("PGR1").Total += C.Item("21A").Total
            C.Item("21A").Exento = 0.0
            C.Item("21A").Gravado = C.Item("21A").Total - C.Item("21A").Exento
        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 as the amount, whether or not the entry is
    ''' captured; if all three are zero, Total is left unchanged. Fully taxable: the whole Total
    ''' goes to PGR1 and Gravado.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If C.Item("22").Cap1 <> 0 Then
                C.Item("22").Total = C.Item("22").Cap1
            ElseIf C.Item("22").Cap2 <> 0 Then
                C.Item("22").Total = C.Item("22").Cap2
            ElseIf C.Item("22").Cap3 <> 0 Then
                C.Item("22").Total = C.Item("22").Cap3
            End If

            C.Item("PGR1").Total += C.Item("22").Total
            C.Item("22").Exento = 0.0
            C.Item("22").Gravado = C.Item("22").Total - C.Item("22").Exento
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured entry takes Cap1 as the amount; otherwise the prior Total is kept. The whole
    ''' Total is taxable and added to PGR1.
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If C.Item("23").Capturado Then
                C.Item("23").Total = C.Item("23").Cap1
            End If

            C.Item("PGR1").Total += C.Item("23").Total
            C.Item("23").Exento = 0.0
            C.Item("23").Gravado = C.Item("23").Total - C.Item("23").Exento
        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Priced like concept 22: the first nonzero of Cap1, Cap2 and Cap3, or the prior Total if all
    ''' are zero. Fully taxable.
    ''' </summary>
    Public Function p_24_FONDO_FIJO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If C.Item("24").Cap1 <> 0 Then
                C.Item("24").Total = C.Item("24").Cap1
            ElseIf C.Item("24").Cap2 <> 0 Then
                C.Item("24").Total = C.Item("24").Cap2
            ElseIf C.Item("24").Cap3 <> 0 Then
                C.Item("24").Total = C.Item("24").Cap3
            End If

            C.Item("PGR1").Total += C.Item("24").Total
            C.Item("24").Exento = 0.0
            C.Item("24").Gravado = C.Item("24").Total - C.Item("24").Exento
        Catch ex As Exception
            MessageBox.Show("p_24_FONDO_FIJO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Priced like concept 22: the first nonzero capture field wins, otherwise Total is unchanged.
    ''' Exento is always zero.
    ''' </summary>
    Public Function p_25_INCENTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If C.Item("25").Cap1 <> 0 Then
                C.Item("25").Total = C.Item("25").Cap1
            ElseIf C.Item("25").Cap2 <> 0 Then
                C.Item("25").Total = C.Item("25").Cap2
            ElseIf C.Item("25").Cap3 <> 0 Then
                C.Item("25").Total = C.Item("25").Cap3
            End If

            C.Item("PGR1").Total += C.Item("25").Total
            C.Item("25").Exento = 0.0
            C.Item("25").Gravado = C.Item("25").Total - C.Item("25").Exento
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rent aid prorated by the days to pay. It reads day-counter concepts, so those must already
    ''' be computed.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim mDiasMensuales As Integer
            Dim mDiasPagar As Double

            ' Days in the month of the period start. This is the divisor for categories other than
            ' "C" outside company "008"; for example 31 in a 31-day month.
            mDiasMensuales = Date.DaysInMonth(Year(P.FechaInicial), Month(P.FechaInicial))

            ' Days to pay are DVIG, DVAC, SEPD and DPEND added, then DIASF, DIASP and DIASS
            ' subtracted; for example 15 + 0 + 0 + 0 - (1 + 0 + 0) = 14.
            mDiasPagar = C("DVIG").Total + C("DVAC").Total + C("SEPD").Total + C("DPEND").Total
            mDiasPagar = mDiasPagar - (C("DIASF").Total + C("DIASP").Total + C("DIASS").Total)

            If C.Item("27").Capturado Then
                ' Cap1 is spread over 30 days for company "008", over 15 days for CategoriaFactor
                ' "C", or over the real month length otherwise. For example, Cap1 3000 over 30
                ' days with 14 days to pay gives 1400; over 15 days it gives 2800.
                If T.ClaveCompania.Trim = "008" Then
                    C("27").Total = (C("27").Cap1 / 30) * mDiasPagar
                Else
                    If T.CategoriaFactor.Trim = "C" Then
                        C("27").Total = (C("27").Cap1 / 15) * mDiasPagar
                    Else
                        C("27").Total = (C("27").Cap1 / mDiasMensuales) * mDiasPagar
                    End If
                End If
            End If

            ' An uncaptured entry keeps its prior Total and still adds it to PGR1.
            C.Item("PGR1").Total += C.Item("27").Total
            C.Item("27").Exento = 0.0
            C.Item("27").Gravado = C.Item("27").Total - C.Item("27").Exento
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured entry takes Cap1 as the amount. Unlike 27D onward, Total is not reset first, so
    ''' an uncaptured entry keeps and adds its prior value.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If C.Item("27B").Capturado Then
                C.Item("27B").Total = C.Item("27B").Cap1
            End If

            C.Item("PGR1").Total += C.Item("27B").Total
            C.Item("27B").Exento = 0.0
            C.Item("27B").Gravado = C.Item("27B").Total - C.Item("27B").Exento
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function

    Public Function p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Reset first, so an uncaptured entry contributes zero to PGR1 rather than a leftover
            ' Total.
            C("27D").Total = 0.0
            If C.Item("27D").Capturado Then
                C.Item("27D").Total = C.Item("27D").Cap1
            End If

            C.Item("PGR1").Total += C.Item("27D").Total
            C.Item("27D").Exento = 0.0
            C.Item("27D").Gravado = C.Item("27D").Total - C.Item("27D").Exento
        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as 27D: Total is zeroed, then set to Cap1 when captured, and it is fully
    ''' taxable into PGR1.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            C("27E").Total = 0.0
            If C.Item("27E").Capturado Then
                C.Item("27E").Total = C.Item("27E").Cap1
            End If

            C.Item("PGR1").Total += C.Item("27E").Total
            C.Item("27E").Exento = 0.0
            C.Item("27E").Gravado = C.Item("27E").Total - C.Item("27E").Exento
        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as 27D: Total is zeroed, then set to Cap1 when captured, and it is fully
    ''' taxable into PGR1.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            C("28").Total = 0.0
            If C.Item("28").Capturado Then
                C.Item("28").Total = C.Item("28").Cap1
            End If

            C.Item("PGR1").Total += C.Item("28").Total
            C.Item("28").Exento = 0.0
            C.Item("28").Gravado = C.Item("28").Total - C.Item("28").Exento
        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as 27D: Total is zeroed, then set to Cap1 when captured, and it is fully
    ''' taxable into PGR1.
    ''' </summary>
    Public Function p_29_BONO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            C("29").Total = 0.0
            If C.Item("29").Capturado Then
                C.Item("29").Total = C.Item("29").Cap1
            End If

            C.Item("PGR1").Total += C.Item("29").Total
            C.Item("29").Exento = 0.0
            C.Item("29").Gravado = C.Item("29").Total - C.Item("29").Exento
        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as 27D: Total is zeroed, then set to Cap1 when captured, and it is fully
    ''' taxable into PGR1.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            C("29B").Total = 0.0
            If C.Item("29B").Capturado Then
                C.Item("29B").Total = C.Item("29B").Cap1
            End If

            C.Item("PGR1").Total += C.Item("29B").Total
            C.Item("29B").Exento = 0.0
            C.Item("29B").Gravado = C.Item("29B").Total - C.Item("29B").Exento
        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function
#End Region
End Class
