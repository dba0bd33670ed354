' Computes payroll perception concepts 19 through 29 for one worker and one period, each method
' reading the captured inputs (Cap1, Cap2, Cap3, Capturado) of its concept in mCONCEPTOS and
' writing Total, Exento and Gravado back into the same collection. Most methods also add to the
' shared "PGR1" accumulator, and exempt portions are mirrored into "EX19" or "EX21", with "EX21"
' further added into "EXEN", so each method should run once per calculation. Vacation concepts 20
' and 20A exchange day counts through "DVAC", and the proportional vacation-premium variant reads
' the Totals of 20 and 20A, so those must be computed first. Concept 21 picks one of three
' variants from gPARAMS02.TipoPrimaVacacional and caps its exempt part at 15 times
' GetSalarioMinimo_, less what "EX21" already accumulated in the year. Errors are shown in a
' message box instead of being raised, so a caller continues with whatever values were written
' before the failure.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.FORMATEO

Partial Public Class CLS_LORVINOR
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sunday premium: Cap2 takes priority over Cap1 as the number of Sundays, and Total is days
    ''' times SueldoDiario times gPARAMS02.PrimaDominical. The exempt part is capped at one daily
    ''' UMA or minimum wage per Sunday. For example, Cap1 = 2, SueldoDiario = 300 and PrimaDominical
    ''' = 0.25 give 150; with a daily limit of 100 the cap is 200, so all 150 is exempt. Nothing is
    ''' added to PGR1 here.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' If only Capturado is True while Cap1 and Cap2 are both zero, neither inner
                    ' branch runs and Total, Exento and Gravado keep their previous values.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado = True Then
                        Dim mSALARIO As Double
                        ' A Cap2 value skips the type, department, position and Sunday-rest
                        ' exclusions that the Cap1 path checks.
                        If .Item("19").Cap2 <> 0 Then
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            ' Exento_UMA selects the UMA as the per-Sunday limit; otherwise the
                            ' minimum wage is used.
                            mSALARIO = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' The limit scales with the Sunday count, e.g. 3 Sundays at 100 allow
                            ' 300 exempt; a Total of 450 then splits into 300 exempt and 150
                            ' taxable.
                            If .Item("19").Total > mSALARIO * .Item("19").Cap2 Then
                                .Item("EX19").Total = mSALARIO * .Item("19").Cap2
                                .Item("19").Exento = mSALARIO * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                ' At or under the limit the whole Total is exempt, so Gravado
                                ' comes out as zero.
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If

                        ElseIf .Item("19").Cap1 <> 0 Then

                            ' Exclusion lists are matched by searching for the trimmed key wrapped
                            ' in commas, so the setting must hold entries like ",A,B," for the
                            ' first and last keys to match. On a match Capturado is cleared and
                            ' the function exits with the concept's amounts left untouched.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' A worker whose first or second rest day is exactly "DOMINGO" after
                            ' trimming gets no premium, since that Sunday is already a rest day.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If



                            ' Same formula and exempt split as the Cap2 path, using Cap1 as the
                            ' Sunday count.
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            mSALARIO = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > mSALARIO * .Item("19").Cap1 Then
                                .Item("EX19").Total = mSALARIO * .Item("19").Cap1
                                .Item("19").Exento = mSALARIO * .Item("19").Cap1
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            ' The message names the method; the function returns no value and the caller is not
            ' told of the failure.
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation pay: the first non-zero of Cap1, Cap2, Cap3 is taken as days times SueldoDiario;
    ''' with none captured, days come from DVAC.Total when it is positive. Only the Cap1 path copies
    ''' days into DVAC.Cap1, and the DVAC path writes them back into Cap1. If nothing applies, Total
    ''' keeps its prior value. The whole amount is taxable.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20").Cap1 <> 0 Then
                        .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20").Cap1

                    ElseIf .Item("20").Cap2 <> 0 Then
                        .Item("20").Total = .Item("20").Cap2 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("20").Cap3 <> 0 Then
                        .Item("20").Total = .Item("20").Cap3 * mTRABAJADOR.SueldoDiario
                    ' Example: DVAC.Total = 6 and SueldoDiario = 250 give a Total of 1500 and Cap1
                    ' = 6.
                    ElseIf .Item("DVAC").Total > 0 Then
                        .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                        .Item("20").Cap1 = .Item("DVAC").Total
                    End If
                    ' PGR1 accumulates with +=, so a second call in the same calculation would add
                    ' this Total again.
                    .Item("PGR1").Total += .Item("20").Total
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unused vacation pay: when captured, Cap1 days times SueldoDiario, with Cap1 copied into
    ''' DVAC.Cap1 even when it is zero (Total is then forced to 0). When not captured, days come
    ''' from DVAC.Total and are written back into Cap1. The result is fully taxable and added to
    ''' PGR1.
    ''' </summary>
    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("20A").Capturado Then
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    Else
                        .Item("20A").Total = 0
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    End If
                Else
                    ' Example: DVAC.Total = 4 and SueldoDiario = 300 give 1200, and Cap1 becomes
                    ' 4.
                    .Item("20A").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                    .Item("20A").Cap1 = .Item("DVAC").Total
                End If
                .Item("PGR1").Total += .Item("20A").Total
                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Vacation premium. A captured concept is computed here from Cap1 days and the worker's
    ''' f_pvaca percentage. Otherwise the TipoPrimaVacacional setting chooses the proportional
    ''' ("P"), anniversary ("A") or captured ("C") variant; any other value computes nothing.
    ''' Because the variants are reached only when Capturado is False, their own Capturado branches
    ''' do not run from here. This captured path does not add the taxable excess to PGR1, unlike the
    ''' variants.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A captured amount is split against the same 15-day exempt limit as the other
                ' paths, and Exento, Gravado and EXEN are updated.
                If .Item("21").Capturado Then
                    ' Example: Cap1 = 6, SueldoDiario = 300 and f_pvaca = 25 give 6 * 300 * 0.25 =
                    ' 450.
                    .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    ' Example: with GetSalarioMinimo_ returning 100, the yearly limit is 1500;
                    ' after 1200 already exempted this year, 300 remains, so 450 splits into 300
                    ' exempt and 150 taxable.
                    Dim mTOPE21 As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                    ' In the first period of the year the annual accumulation is ignored, so the
                    ' full 15-day limit is available; without an annual collection it is never
                    ' reduced.
                    If IsNothing(mCONCEPTOSANUALES) = False AndAlso mPERIODO.IsAnioInicio = False Then
                        mTOPE21 -= mCONCEPTOSANUALES("EX21").AcumuladoAnual
                    End If
                    ' The remaining limit is floored at zero so Exento cannot go negative once the
                    ' year's exemption is used up.
                    If mTOPE21 < 0 Then mTOPE21 = 0
                    If .Item("21").Total > mTOPE21 Then
                        .Item("EX21").Total = mTOPE21
                    Else
                        .Item("EX21").Total = .Item("21").Total
                    End If
                    .Item("21").Exento = .Item("EX21").Total
                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    ' EXEN gathers the exempt amounts of several concepts, so this adds rather
                    ' than assigns.
                    .Item("EXEN").Total += .Item("EX21").Total

                Else


                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        ' Esta pagada la prima la calculo proporcional a lo pagado de cada concepto
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        ' proporcional a los dias de aniversario
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                        ' capturada
                        p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    End If

                End If


            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional premium: when captured, Cap1 is days, Cap2 a fixed amount and Cap3 a percentage
    ''' of the vacation Totals, taken in that order. Otherwise it is f_pvaca percent of the Totals
    ''' of 20 and 20A, so those must be computed earlier in the same collection. The exempt part
    ''' uses the same 15-day limit, and only the taxable excess goes to PGR1.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mEX21 As CLS_CONCEPTO
            Dim mACUM21 As Double
            Dim mPRIMA15UMA As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
            With mCONCEPTOS

                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then

                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)

                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2

                    ElseIf .Item("21").Cap3 <> 0 Then
                        ' Example: Cap3 = 25 with concept 20 at 1500 and 20A at 0 gives 375.
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                    Else
                        .Item("21").Total = 0

                    End If


                Else


                    ' Example: vacation Totals 1500 + 500 with f_pvaca = 25 give 500, and Cap1
                    ' records the combined day count.
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                    .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1


                End If
                ' With an annual collection, the limit is what is left of 15 times
                ' GetSalarioMinimo_ after this year's EX21, except in the first period of the
                ' year.
                If IsNothing(mCONCEPTOSANUALES) = False Then
                    mEX21 = mCONCEPTOSANUALES("EX21")
                    If mPERIODO.IsAnioInicio Then
                        mACUM21 = mPRIMA15UMA
                    Else
                        mACUM21 = mPRIMA15UMA - mEX21.AcumuladoAnual
                    End If
                    If mACUM21 < 0 Then
                        mACUM21 = 0
                    End If
                    ' When the remaining limit equals the Total, the Else branch runs and gives
                    ' the same result: all exempt and zero added to PGR1.
                    If mACUM21 > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = mACUM21
                        ' Only the amount above the exempt limit is added to PGR1, not the whole
                        ' Total as for concepts 20 and 22.
                        .Item("PGR1").Total += (.Item("21").Total - mACUM21)
                        .Item("21").Exento = mACUM21
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If

                Else
                    ' Without annual data the full 15-day limit applies; a zero Total falls to the
                    ' Else branch and becomes a zero exempt amount.
                    If mPRIMA15UMA < .Item("21").Total And .Item("21").Total > 0 Then
                        .Item("EX21").Total = mPRIMA15UMA
                        .Item("PGR1").Total += (.Item("21").Total - mPRIMA15UMA)
                        .Item("21").Exento = mPRIMA15UMA
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If

                End If
                ' EX21 is added to EXEN on every path of this method, including a zero Total.
                .Item("EXEN").Total += .Item("EX21").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Anniversary premium: pays f_vaca days times SueldoDiario times f_pvaca percent, but only in
    ''' the period that contains the worker's hiring anniversary, using FechaIngreso or, when that
    ''' is empty, FechaAlta. In any other period, 21 and EX21 keep their existing values and EX21's
    ''' current Total is still added to EXEN. The exempt split matches the other variants.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mPINTA_PVACA As Integer = 0
        Dim mPINTA_VACA As Integer = 0
        Try
            Dim mEX21 As CLS_CONCEPTO
            Dim mACUM21 As Double
            Dim mPRIMA15UMA As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
            Dim mFECHA_INGRESO As Date
            Dim mCANTIDAD_PAGO As Integer
            With mCONCEPTOS
                'Las nuevas altas que se el solicito que si en el periodo en l que cae la fecha de aniversario le paguen vacaciones
                mFECHA_INGRESO = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                mPINTA_VACA = mTRABAJADOR.f_vaca
                mPINTA_PVACA = mTRABAJADOR.f_pvaca

                ' The anniversary is the latest one on or before the period end. Payment
                ' happens only when the
                ' hire date is before the period start and that anniversary falls between
                ' FechaInicial and FechaFinal inclusive.
                Dim mANIV As Date = mFECHA_INGRESO.AddYears(mPERIODO.FechaFinal.Year - mFECHA_INGRESO.Year)
                ' Example: hire date 2015-03-10 and a period of 2024-03-04 to 2024-03-17 give
                ' 2024-03-10, which lies in the period, so the premium is paid; for a January 2024
                ' period the date moves back to 2023-03-10 and nothing is paid. A 29 February hire
                ' date becomes 28 February in non-leap years through AddYears.
                If mANIV > mPERIODO.FechaFinal Then mANIV = mFECHA_INGRESO.AddYears(mPERIODO.FechaFinal.Year - mFECHA_INGRESO.Year - 1)
                ' Requiring the hire date before the period start keeps a new hire from being paid
                ' in the very period they joined.
                If mFECHA_INGRESO < mPERIODO.FechaInicial And mPERIODO.FechaInicial <= mANIV And mPERIODO.FechaFinal >= mANIV Then
                    mCANTIDAD_PAGO = Int(DateDiff(DateInterval.Day, mFECHA_INGRESO, mPERIODO.FechaInicial.AddMonths(-2)) / 365)


                    ' Example: f_vaca = 12, SueldoDiario = 400 and f_pvaca = 25 give 1200; under a
                    ' 1500 limit it is fully exempt.
                    .Item("21").Total = mPINTA_VACA * mTRABAJADOR.SueldoDiario * (mPINTA_PVACA / 100)
                    .Item("21").Cap1 = mPINTA_VACA
                    If IsNothing(mCONCEPTOSANUALES) = False Then
                        mEX21 = mCONCEPTOSANUALES("EX21")
                        If mPERIODO.IsAnioInicio Then
                            mACUM21 = mPRIMA15UMA
                        Else
                            mACUM21 = mPRIMA15UMA - mEX21.AcumuladoAnual
                        End If
                        If mACUM21 < 0 Then
                            mACUM21 = 0
                        End If
                        If mACUM21 > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = mACUM21
                            .Item("PGR1").Total += (.Item("21").Total - mACUM21)
                            .Item("21").Exento = mACUM21
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If

                    Else
                        If mPRIMA15UMA < .Item("21").Total And .Item("21").Total > 0 Then
                            .Item("EX21").Total = mPRIMA15UMA
                            .Item("PGR1").Total += (.Item("21").Total - mPRIMA15UMA)
                            .Item("21").Exento = mPRIMA15UMA
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If

                    End If
                End If
                .Item("EXEN").Total += .Item("EX21").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured premium: when Capturado is set, Cap1 days times SueldoDiario times Cap2 percent is
    ''' used when both are non-zero, otherwise Cap3 as an amount. With neither, or when not captured
    ''' (as when reached through p_21_PRIMA_VACACIONAL_), the existing Total is kept and only the
    ''' exempt split is recomputed.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mEX21 As CLS_CONCEPTO
            Dim mACUM21 As Double
            Dim mPRIMA15UMA As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
            With mCONCEPTOS
                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 AndAlso .Item("21").Cap2 <> 0 Then
                        ' Example: Cap1 = 10, SueldoDiario = 200 and Cap2 = 30 give 10 * 200 *
                        ' 0.30 = 600.
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                    ElseIf .Item("21").Cap3 <> 0 Then
                        .Item("21").Total = .Item("21").Cap3
                    End If
                End If
                ' Same remaining-limit rule as the other variants: the full 15-day limit in the
                ' first period of the year, otherwise reduced by this year's EX21 and floored at
                ' zero.
                If IsNothing(mCONCEPTOSANUALES) = False Then
                    mEX21 = mCONCEPTOSANUALES("EX21")
                    If mPERIODO.IsAnioInicio Then
                        mACUM21 = mPRIMA15UMA
                    Else
                        mACUM21 = mPRIMA15UMA - mEX21.AcumuladoAnual
                    End If
                    If mACUM21 < 0 Then
                        mACUM21 = 0
                    End If
                    If mACUM21 > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = mACUM21
                        .Item("PGR1").Total += (.Item("21").Total - mACUM21)
                        .Item("21").Exento = mACUM21
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If

                Else
                    If mPRIMA15UMA < .Item("21").Total And .Item("21").Total > 0 Then
                        .Item("EX21").Total = mPRIMA15UMA
                        .Item("PGR1").Total += (.Item("21").Total - mPRIMA15UMA)
                        .Item("21").Exento = mPRIMA15UMA
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If

                End If
                .Item("EXEN").Total += .Item("EX21").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Productivity bonus: the first non-zero of Cap1, Cap2, Cap3 is taken as the amount, and the
    ''' whole of it is taxable and added to PGR1. If all three are zero, Total keeps its previous
    ''' value.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If
                .Item("PGR1").Total += .Item("22").Total
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 is a fixed amount; Cap2 is a monthly amount prorated by DNOM.Total over a 30-day month,
    ''' so DNOM must already be computed. Example: Cap2 = 3000 and DNOM = 15 give 1500.
    ''' </summary>
    Public Function p_23_COMPENSACION_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("23").Cap1 <> 0 Then
                    .Item("23").Total = .Item("23").Cap1
                ElseIf .Item("23").Cap2 <> 0 Then
                    .Item("23").Total = .Item("23").Cap2 / 30 * (.Item("DNOM").Total)
                End If
                .Item("PGR1").Total += .Item("23").Total
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_23_COMPENSACION_F_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-non-zero capture rule as concept 22; fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_24_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("24").Cap1 <> 0 Then
                    .Item("24").Total = .Item("24").Cap1
                ElseIf .Item("24").Cap2 <> 0 Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf .Item("24").Cap3 <> 0 Then
                    .Item("24").Total = .Item("24").Cap3
                End If
                .Item("PGR1").Total += .Item("24").Total
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_24_FONDO_FIJO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-non-zero capture rule; the whole amount is taxable and goes to PGR1.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("25").Cap1 <> 0 Then
                    .Item("25").Total = .Item("25").Cap1
                ElseIf .Item("25").Cap2 <> 0 Then
                    .Item("25").Total = .Item("25").Cap2
                ElseIf .Item("25").Cap3 <> 0 Then
                    .Item("25").Total = .Item("25").Cap3
                End If
                .Item("PGR1").Total += .Item("25").Total
                .Item("25").Exento = 0
                .Item("25").Gravado = .Item("25").Total - .Item("25").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rent aid is paid only in a period that closes the month: Total is reset to zero first, so
    ''' other periods add nothing to PGR1. In a month-end period the first non-zero of Cap1, Cap2,
    ''' Cap3 is used.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("27").Total = 0
                If mPERIODO.IsMesFin Then
                    If .Item("27").Cap1 <> 0 Then
                        .Item("27").Total = .Item("27").Cap1
                    ElseIf .Item("27").Cap2 <> 0 Then
                        .Item("27").Total = .Item("27").Cap2
                    ElseIf .Item("27").Cap3 <> 0 Then
                        .Item("27").Total = .Item("27").Cap3
                    End If
                End If
                .Item("PGR1").Total += .Item("27").Total
                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-non-zero capture rule; fully taxable, with the Total added to PGR1.
    ''' </summary>
    Public Function p_28_INTERESES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("28").Cap1 <> 0 Then
                    .Item("28").Total = .Item("28").Cap1
                ElseIf .Item("28").Cap2 <> 0 Then
                    .Item("28").Total = .Item("28").Cap2
                ElseIf .Item("28").Cap3 <> 0 Then
                    .Item("28").Total = .Item("28").Cap3
                End If
                .Item("PGR1").Total += .Item("28").Total
                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_28_INTERESES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Other perceptions: same first-non-zero capture rule, fully taxable; all-zero captures leave
    ''' the previous Total, which is still added to PGR1.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If
                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function
End Class
