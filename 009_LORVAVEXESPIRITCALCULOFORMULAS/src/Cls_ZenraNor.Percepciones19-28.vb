' Computes perception concepts 19 through 28 for one worker and period. Each method reads its
' captured inputs (Cap1, Cap2, Cap3, Capturado) from the concept collection and writes Total,
' Exento and Gravado back into it. Most methods also add their Total to the shared PGR1 item, and
' the concept 21 variants add their exempt amount to EXEN, so calling a method again for the same
' worker adds its amount again. Concept 21 dispatches on gPARAMS02.TipoPrimaVacacional to one of
' three variants, which share an exemption limited by what the annual EX21 item has already
' accumulated. Concepts 20 and 20A fill DVAC and their own totals, which the proportional premium
' reads, so they must run before it.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL


Partial Public Class CLS_ZENRANOR
    Implements I_FORMULARIO


    '*****************************************************************************
    '*/
    '*/ CONCEPTO: 19.- PRIMA DOMINICAL
    '*****************************************************************************
    Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Splits the Sunday premium into Exento and Gravado, with a cap proportional to the
        ' quantity captured. Unlike most methods here, it never adds to PGR1.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' The method does nothing unless some capture exists. When Capturado is True
                    ' but both Cap1 and Cap2 are zero, neither branch below runs and all amounts
                    ' keep their prior values.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado = True Then
                        Dim SMG As Double
                        ' Cap2 takes precedence over Cap1. The exclusion checks for worker type,
                        ' department, position and Sunday rest apply only on the Cap1 path.
                        If .Item("19").Cap2 <> 0 Then
                            ' Example: Cap2 = 2, SueldoDiario = 300 and PrimaDominical = 0.25 give
                            ' Total = 2 * 300 * 0.25 = 150.
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            ' Exento_UMA on the concept selects which daily parameter caps the
                            ' exempt part. IIf evaluates both arguments before choosing, so both
                            ' parameters are read.
                            SMG = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' The cap is the chosen daily value times the quantity. With SMG = 200
                            ' and Cap2 = 2 the cap is 400, so a Total of 150 is entirely exempt
                            ' and Gravado is 0. A Total of 500 gives Exento 400 and Gravado 100.
                            If .Item("19").Total > SMG * .Item("19").Cap2 Then
                                .Item("EX19").Total = SMG * .Item("19").Cap2
                                .Item("19").Exento = SMG * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                ' When under the cap, the whole Total is exempt and Gravado
                                ' becomes zero.
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        ' The Cap1 path applies the same cap logic as the Cap2 path, but only
                        ' after the worker passes four exclusion checks.
                        ElseIf .Item("19").Cap1 <> 0 Then
                            ' Each exclusion parameter is matched as a comma-delimited list. The
                            ' trimmed code is wrapped in commas, so a list like ",A,B," matches
                            ' worker type "A" but not "AB". The list must start and end with a
                            ' comma for its first and last entries to match.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," + mTRABAJADOR.TipoTrabajador.Trim + ",") <> 0 Then
                                ' On exclusion the concept is marked not captured and the method
                                ' exits, leaving Total, Exento, Gravado and EX19 unchanged.
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," + mTRABAJADOR.ClaveDepartamento.Trim + ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," + mTRABAJADOR.ClavePuesto.Trim + ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            ' A worker whose first or second rest day is "DOMINGO" is excluded.
                            ' The comparison is exact after trimming, so it is case-sensitive.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then  ' PRG-10877 cuando el empleado descansa en domingo, no se recibe Prima Dominical
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            ' This uses the same formula and cap as the Cap2 path, with Cap1 as
                            ' the quantity.
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            SMG = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > SMG * .Item("19").Cap1 Then
                                .Item("EX19").Total = SMG * .Item("19").Cap1
                                .Item("19").Exento = SMG * .Item("19").Cap1
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        End If
                    End If
                End With 'cpcto
            End With 'trab
        Catch ex As Exception
            ' Any exception ends the calculation where it occurred, so some items may already hold
            ' new values. The error is only shown to the user, not rethrown.
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " + ex.Message)
        End Try
    End Function
    '*****************************************************************************
    '*/
    '*/ CONCEPTO: 20.- VACACIONES
    '*****************************************************************************
    Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Prices vacation days at the daily salary, either from the captured days or from the days
        ' held in DVAC.Total.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Captured days are copied into DVAC.Cap1 so the vacation-days item reflects
                    ' what was paid.
                    If .Item("20").Capturado Then
                        .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20").Cap1
                    Else
                        ' When not captured and DVAC.Total is zero or negative, Total keeps
                        ' whatever value it had on entry, and that value is still added to PGR1
                        ' below.
                        If .Item("DVAC").Total > 0 Then
                            ' Example: DVAC.Total = 6 and SueldoDiario = 300 give Total = 1800,
                            ' and Cap1 records the 6 days.
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                            .Item("20").Cap1 = .Item("DVAC").Total
                        End If
                    End If
                    ' The Total is added to PGR1 on every path, and Exento is forced to 0 so
                    ' Gravado always equals Total.
                    .Item("PGR1").Total += .Item("20").Total
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With 'cpcto
            End With 'trab
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " + ex.Message)
        End Try
    End Function
    '*****************************************************************************
    '*/ VAC ASIMILADAS NO DISFRUTADAS
    '*****************************************************************************
    Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Prices the 20A vacation days at the daily salary and mirrors the captured or derived
        ' days between 20A and DVAC.
        Try
            With mCONCEPTOS
                ' When captured with Cap1 = 0, the total is cleared and DVAC.Cap1 is set to zero.
                If .Item("20A").Capturado Then
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20A").Cap1  ' PROGRAMACION : 20/not/2019  ,    ID: REQ-PRG-9898 FECHA: 14-ABRIL-2020
                    Else
                        ' PROGRAMACION : 20/not/2019  ,    ID: REQ-PRG-9898 FECHA: 14-ABRIL-2020
                        .Item("20A").Total = 0
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    End If
                Else
                    ' Unlike p_20_VACACIONES_, this path does not check DVAC.Total first. A zero
                    ' or negative day count overwrites Total with zero or a negative amount.
                    .Item("20A").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                    .Item("20A").Cap1 = .Item("DVAC").Total
                End If
                ' The amount is added to PGR1 with no exemption, so Gravado equals Total.
                .Item("PGR1").Total += .Item("20A").Total
                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " + ex.Message)
        End Try
    End Function
    '*****************************************************************************
    '*/
    '*/ CONCEPTO: 21.- PRIMA VACACIONAL
    '*****************************************************************************
    Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Values the vacation premium. A captured value is computed here, with an exemption
        ' limited to 15 times GetSalarioMinimo_ less what EX21 has already accumulated in the
        ' year. Otherwise the work is delegated to the variant chosen by parameter.
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim EXENTO_DISPONIBLE As Double
                        If .Item("21").Capturado Then

                            ' calcular el conceoto capturado
                            .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)

                            ' calcular la exención
                            If Not mCONCEPTOSANUALES Is Nothing Then
                                With mCONCEPTOSANUALES.Item("EX21")
                                    If mPERIODO.IsAnioInicio Then
                                        ' At the start of the year the full amount is available,
                                        ' and the accumulated annual EX21 is ignored.
                                        EXENTO_DISPONIBLE = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                                    Else
                                        ' Example: GetSalarioMinimo_ returns 100 and
                                        ' AcumuladoAnual is 1200, so 1500 - 1200 = 300 remains
                                        ' exempt.
                                        EXENTO_DISPONIBLE = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15 - .AcumuladoAnual
                                    End If
                                End With
                                ' si sale negativo el exento, poner cero
                                If EXENTO_DISPONIBLE < 0 Then
                                    EXENTO_DISPONIBLE = 0
                                End If
                                ' mostrar el exento
                                If EXENTO_DISPONIBLE > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    If EXENTO_DISPONIBLE > 0 Then
                                        .Item("EX21").Total = EXENTO_DISPONIBLE
                                        .Item("21").Exento = EXENTO_DISPONIBLE
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        ' With nothing left to exempt, Exento is set to 0.01 while
                                        ' Gravado keeps the full Total, so Exento plus Gravado
                                        ' exceeds Total by 0.01.
                                        .Item("EX21").Total = 0.01
                                        .Item("21").Exento = 0.01
                                        .Item("21").Gravado = .Item("21").Total
                                    End If
                                End If
                            Else
                                If EXENTO_DISPONIBLE > .Item("21").Total And .Item("21").Total > 0 Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = EXENTO_DISPONIBLE
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If
                        Else
                            ' Only a non-captured premium is dispatched. A TipoPrimaVacacional
                            ' other than "P", "A" or "C" leaves every amount untouched. This
                            ' captured path adds nothing to PGR1 or EXEN, while the variants do.
                            Select Case gPARAMS02.TipoPrimaVacacional
                                Case "P"
                                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                Case "A"
                                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                Case "C"
                                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            End Select
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " + ex.Message)
        End Try
    End Function
    '*****************************************************************************
    '*/ A.- PRIMA VACACIONAL PROPORCIONAL
    '*/ 21.- PRIMA VACACIONAL PROPORCIONAL
    '*****************************************************************************
    Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Proportional variant: derives the premium from the vacation amounts already computed for
        ' 20 and 20A, then applies the same annual exemption limit and accumulates into PGR1 and
        ' EXEN.
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim EXENTO_ANUAL As Double
                        Dim EXENTO_DISPONIBLE As Double
                        ' The annual exempt amount is 15 times the value GetSalarioMinimo_ returns
                        ' for this worker and period.
                        EXENTO_ANUAL = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                        If .Item("21").Capturado Then
                            ' calcular el conceoto capturado
                            'SE ORIGINA POR NOT/6466
                            'Antes se calculaba con los días 
                            If .Item("21").Cap1 <> 0 Then
                                .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                            ElseIf .Item("21").Cap2 <> 0 Then
                                .Item("21").Total = .Item("21").Cap2
                            ElseIf .Item("21").Cap3 <> 0 Then
                                .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                            Else
                                .Item("21").Total = 0
                            End If
                        Else
                            ' This reads the totals and day counts written by p_20_VACACIONES_ and
                            ' p_20A_VAC_NO_DISF_, so those must run first. Example: totals 1800
                            ' and 0 with f_pvaca = 25 give 450, and Cap1 becomes the combined
                            ' days.
                            .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                            .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                        End If
                        ' calcular la exención
                        If Not mCONCEPTOSANUALES Is Nothing Then
                            With mCONCEPTOSANUALES.Item("EX21")
                                If mPERIODO.IsAnioInicio Then
                                    EXENTO_DISPONIBLE = EXENTO_ANUAL
                                Else
                                    EXENTO_DISPONIBLE = EXENTO_ANUAL - .AcumuladoAnual
                                End If
                            End With
                            ' si sale negativo el exento, poner cero
                            If EXENTO_DISPONIBLE < 0 Then
                                EXENTO_DISPONIBLE = 0
                            End If
                            ' mostrar el exento
                            If EXENTO_DISPONIBLE > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                ' Example: 300 available against a Total of 450 sets EX21 to 300
                                ' and adds 150 to PGR1. With 0 available, EX21 is 0, PGR1 gains
                                ' the whole 450, and Exento takes 0.01, leaving Gravado at 449.99.
                                .Item("EX21").Total = EXENTO_DISPONIBLE
                                .Item("PGR1").Total += .Item("21").Total - EXENTO_DISPONIBLE
                                .Item("21").Exento = IIf(EXENTO_DISPONIBLE <= 0, 0.01, EXENTO_DISPONIBLE)
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        Else
                            ' Without an annual collection, the full annual amount is available
                            ' regardless of earlier accumulation, and PGR1 is not increased.
                            If EXENTO_ANUAL > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = EXENTO_ANUAL
                                .Item("21").Exento = EXENTO_ANUAL
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If
                        ' EX21.Total is added to EXEN on every path, including when it is zero.
                        .Item("EXEN").Total += .Item("EX21").Total
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " + ex.Message)
        End Try
    End Function
    '*****************************************************************************
    '*/
    '*/ B.- PRIMA VACACIONAL ANIVERSARIO
    '*/ 21.- PRIMA VACACIONAL ANIVERSARIO
    '*****************************************************************************
    Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Anniversary variant: pays the configured vacation days at the premium percentage only in
        ' the period that contains the worker's anniversary, then applies the shared exemption
        ' logic.
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim EXENTO_ANUAL As Double
                        Dim EXENTO_DISPONIBLE As Double
                        Dim FechaAniversario As DateTime
                        Dim DiasProporcional As Double
                        Dim DiasProporcional_Vaca As Integer = 0
                        Dim FormulaDiasProporcional As Integer = 0
                        EXENTO_ANUAL = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                        ' FechaIngreso is used unless it holds Date.MinValue, in which case
                        ' FechaAlta is used instead.
                        FechaAniversario = IIf(mTRABAJADOR.FechaIngreso = Date.MinValue, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                        DiasProporcional_Vaca = mTRABAJADOR.f_vaca
                        FormulaDiasProporcional = mTRABAJADOR.f_pvaca
                        ' The premium is paid only when the worker joined before the period starts
                        ' and this year's anniversary falls between FechaInicial and FechaFinal.
                        ' The year comes from the period, not from the system clock.
                        Dim AniversarioPeriodo As Date = DateSerial(mPERIODO.FechaInicial.Year, FechaAniversario.Month, FechaAniversario.Day)
                        ' The anniversary is moved to the next year when it falls before the
                        ' period start. Example: for a period of Dec 20 to Jan 2 and a Jan 1
                        ' anniversary, Jan 1 of the start year is too early, so Jan 1 of the
                        ' following year is used and falls within the period.
                        If AniversarioPeriodo < mPERIODO.FechaInicial Then AniversarioPeriodo = DateSerial(mPERIODO.FechaInicial.Year + 1, FechaAniversario.Month, FechaAniversario.Day)
                        ' Outside the anniversary period, amount 21 keeps its previous value and
                        ' is not reset. Its EX21 total is still added to EXEN below.
                        If FechaAniversario < mPERIODO.FechaInicial And mPERIODO.FechaInicial <= AniversarioPeriodo And mPERIODO.FechaFinal >= AniversarioPeriodo Then
                            DiasProporcional = Decimal.Truncate(DateDiff(DateInterval.Day, FechaAniversario, mPERIODO.FechaInicial.AddMonths(-2)) / 365)
                            ' calcular el conceoto capturado
                            .Item("21").Total = DiasProporcional_Vaca * mTRABAJADOR.SueldoDiario * (FormulaDiasProporcional / 100)
                            .Item("21").Cap1 = DiasProporcional_Vaca
                            ' calcular la exención
                            If Not mCONCEPTOSANUALES Is Nothing Then
                                With mCONCEPTOSANUALES.Item("EX21")
                                    If mPERIODO.IsAnioInicio Then
                                        EXENTO_DISPONIBLE = EXENTO_ANUAL
                                    Else
                                        EXENTO_DISPONIBLE = EXENTO_ANUAL - .AcumuladoAnual
                                    End If
                                End With
                                ' si sale negativo el exento, poner cero
                                If EXENTO_DISPONIBLE < 0 Then
                                    EXENTO_DISPONIBLE = 0
                                End If
                                ' mostrar el exento
                                If EXENTO_DISPONIBLE > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = EXENTO_DISPONIBLE
                                    .Item("PGR1").Total += .Item("21").Total - EXENTO_DISPONIBLE
                                    .Item("21").Exento = IIf(EXENTO_DISPONIBLE <= 0, 0.01, EXENTO_DISPONIBLE)
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            Else
                                If EXENTO_ANUAL > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = EXENTO_ANUAL
                                    .Item("21").Exento = EXENTO_ANUAL
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If
                        End If
                        ' EXEN is increased even when no anniversary fell in the period, using
                        ' whatever EX21.Total currently holds.
                        .Item("EXEN").Total += .Item("EX21").Total
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " + ex.Message)
        End Try
    End Function
    '*****************************************************************************
    '*/
    '*/ C.- PRIMA VACACIONAL CAPTURADA
    '*/ 21.- PRIMA VACACIONAL PROPORCIONAL
    '*****************************************************************************
    Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Captured variant: takes the premium from days times a captured percentage, or from a
        ' fixed amount, then applies the shared annual exemption.
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim EXENTO_ANUAL As Double
                        Dim EXENTO_DISPONIBLE As Double
                        EXENTO_ANUAL = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                        If .Item("21").Capturado Then
                            ' calcular el conceoto capturado
                            If .Item("21").Cap1 <> 0 AndAlso .Item("21").Cap2 <> 0 Then
                                .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                            ElseIf .Item("21").Cap3 <> 0 Then
                                .Item("21").Total = .Item("21").Cap3
                            Else
                                .Item("21").Total = 0
                            End If
                        End If
                        ' calcular la exención
                        If Not mCONCEPTOSANUALES Is Nothing Then
                            With mCONCEPTOSANUALES.Item("EX21")
                                If mPERIODO.IsAnioInicio Then
                                    EXENTO_DISPONIBLE = EXENTO_ANUAL
                                Else
                                    EXENTO_DISPONIBLE = EXENTO_ANUAL - .AcumuladoAnual
                                End If
                            End With
                            ' si sale negativo el exento, poner cero
                            If EXENTO_DISPONIBLE < 0 Then
                                EXENTO_DISPONIBLE = 0
                            End If
                            ' mostrar el exento
                            If EXENTO_DISPONIBLE > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                ' The excess over the remaining exemption goes to PGR1. Exento
                                ' uses 0.01 in place of zero, as in the other variants.
                                .Item("EX21").Total = EXENTO_DISPONIBLE
                                .Item("PGR1").Total += .Item("21").Total - EXENTO_DISPONIBLE
                                .Item("21").Exento = IIf(EXENTO_DISPONIBLE <= 0, 0.01, EXENTO_DISPONIBLE)
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        Else
                            If EXENTO_ANUAL > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = EXENTO_ANUAL
                                .Item("21").Exento = EXENTO_ANUAL
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If
                        ' The exempt amount is added to EXEN on every path.
                        .Item("EXEN").Total += .Item("EX21").Total
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " + ex.Message)
        End Try
    End Function
    '*****************************************************************************
    '*/
    '*/ CONCEPTO: 21A.- PRIMA VACAC EJERCICIO ANTERIOR
    '*****************************************************************************
    Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Takes the previous-year premium as a captured amount. It is fully added to PGR1 with no
        ' exemption.
        Try
            With mCONCEPTOS
                If .Item("21A").Capturado Then
                    ' When not captured, the existing Total is kept and is still added to PGR1.
                    .Item("21A").Total = .Item("21A").Cap1
                End If
                .Item("PGR1").Total += .Item("21A").Total
                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento
            End With 'cpcto
        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " + ex.Message)
        End Try
    End Function
    '*****************************************************************************
    '*/
    '*/ CONCEPTO: 22.- PREMIO DE PRODUCTIVIDAD
    '*****************************************************************************
    Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The first non-zero captured field becomes Total. When all three are zero, Total keeps
        ' its prior value, which is still added to PGR1 with Exento 0.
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
            End With 'cpcto
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " + ex.Message)
        End Try
    End Function
    '*****************************************************************************
    '*/
    '*/ CONCEPTO: 23.- COMPENSACION FIJA DESTAJOS
    '*****************************************************************************
    Function p_23_COMPENSACION_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Cap1 is a fixed amount. Cap2 is treated as a 30-day amount prorated by DNOM.Total.
        ' Example: Cap2 = 3000 and DNOM.Total = 15 give 3000 / 30 * 15 = 1500.
        Try
            With mCONCEPTOS
                If .Item("23").Cap1 <> 0 Then
                    .Item("23").Total = .Item("23").Cap1
                ElseIf .Item("23").Cap2 <> 0 Then
                    .Item("23").Total = .Item("23").Cap2 / 30 * .Item("DNOM").Total
                End If
                ' DNOM must be computed before this runs for the prorated amount to be meaningful.
                ' The result is fully added to PGR1 as Gravado.
                .Item("PGR1").Total += .Item("23").Total
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With 'cpcto
        Catch ex As Exception
            MessageBox.Show("p_23_COMPENSACION_F_() : " + ex.Message)
        End Try
    End Function
    '*****************************************************************************
    '*/
    '*/ CONCEPTO: 24.- FONDO FIJO
    '*****************************************************************************
    Function p_24_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' As with concept 22, the first non-zero captured field becomes Total, and a previous
        ' Total is kept when none is set.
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
            End With 'cpcto
        Catch ex As Exception
            MessageBox.Show("p_24_FONDO_FIJO_() : " + ex.Message)
        End Try
    End Function
    '*****************************************************************************
    '*/
    '*/ CONCEPTO: 25.- INCENTIVO
    '*****************************************************************************
    Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The first non-zero capture sets Total, and the whole amount is added to PGR1 as Gravado.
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
            End With 'cpcto
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " + ex.Message)
        End Try
    End Function
    '*****************************************************************************
    '*/
    '*/ CONCEPTO: 27.- AYUDA RENTA
    '*****************************************************************************
    Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Pays only in a "CATORCENAL" period flagged as month end. In any other period, Total is
        ' reset to 0 while Exento, Gravado and PGR1 are left unchanged.
        Try
            With mPERIODO
                With mCONCEPTOS
                    .Item("27").Total = 0
                    ' The category comparison is an exact, case-sensitive string match.
                    If mPERIODO.Categoria = "CATORCENAL" And mPERIODO.IsMesFin Then
                        If .Item("27").Cap1 <> 0 Then
                            .Item("27").Total = .Item("27").Cap1
                        ElseIf .Item("27").Cap2 <> 0 Then
                            .Item("27").Total = .Item("27").Cap2
                        ElseIf .Item("27").Cap3 <> 0 Then
                            .Item("27").Total = .Item("27").Cap3
                        End If
                        ' Inside the qualifying period the amount is added to PGR1 with no
                        ' exemption.
                        .Item("PGR1").Total += .Item("27").Total
                        .Item("27").Exento = 0
                        .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
                    End If
                End With 'cpcto
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " + ex.Message)
        End Try
    End Function
    '*****************************************************************************
    '*/
    '*/ CONCEPTO: 27B AYUDA RENTA MENSUAL isr
    '*****************************************************************************
    Function p_27B_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Total is reset to 0 before the Capturado check, so an uncaptured 27B always adds 0 to
        ' PGR1 and gets zero Exento and Gravado.
        Try
            With mCONCEPTOS
                .Item("27B").Total = 0
                If .Item("27B").Capturado Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If
                .Item("PGR1").Total += .Item("27B").Total
                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With 'cpcto
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_RENTA_ : " + ex.Message)
        End Try
    End Function
    '*****************************************************************************
    '*/
    '*/ CONCEPTO: 28.- INTERESES
    '*****************************************************************************
    Function p_28_INTERESES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The first non-zero captured field sets Total. It is fully added to PGR1 with Exento 0,
        ' and a prior Total is kept when no field is set.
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
            End With 'cpcto
        Catch ex As Exception
            MessageBox.Show("p_28_INTERESES_ : " + ex.Message)
        End Try
    End Function
End Class
