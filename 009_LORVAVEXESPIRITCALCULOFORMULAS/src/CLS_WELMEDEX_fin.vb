' Calculates the pay items due when a worker leaves, up to the leaving date FechaBaja. The items
' are overtime, proportional vacation and year-end bonus, indemnity and seniority premium,
' savings-fund payouts, vouchers, a monthly tax projection, day counts and net rounding. Every
' method reads and writes entries of a shared CLS_COLLECTION_CONCEPTOS keyed by concept code,
' filling Total, Exento, Gravado and the Cap fields, and adds taxable shares to PGR1, PGR2 or
' PGR3. A captured entry (Capturado) overrides the computed value. ProcesarCalculoFiniquito fixes
' the call order, because later steps read totals that earlier ones wrote (42 before 44, 20A
' before 21, PGR1 before tax). Each step reports its own exception in a message box and carries
' on; only the driver rethrows.
Imports System.Windows.Forms

Public Class CLS_WELMEDEX_fin
    Inherits CLS_WELMEDEX
    Dim OPERACION As String


    ''' <summary>
    ''' Computes overtime concepts 10, 11, 17 and 18 and splits each into an exempt part and a
    ''' taxable part added to PGR1. For 10, 17 and 18, Cap1 alone is a count multiplied by a rate
    ''' built from SueldoDiario, and Cap2 alone is a ready amount. With both or neither set the
    ''' Total keeps its prior value, which for 10 is 0 because it was just cleared. 17 and 18 share
    ''' one exempt ceiling with 10, so they must be processed after it, in this order.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Only 10, 11 and EX10 are cleared here; 17, 18, EX17 and EX18 keep whatever
                    ' they held on entry when their own entry is not captured.
                    .Item("10").Total = 0
                    .Item("11").Total = 0
                    .Item("EX10").Total = 0

                    ' vBandera doubles the exempt ceiling once Cap1 of 10 reaches 9: Cap1 6 gives
                    ' 1, while Cap1 9 or 12 gives 2. Concepts 17 and 18 reuse this value instead
                    ' of their own Cap1.
                    Dim vBandera As Integer = IIf(.Item("10").Cap1 < 9.0, 1, 2)
                    With .Item("10")
                        If .Capturado Then
                            ' The hourly rate is SueldoDiario / 8, paid double: SueldoDiario 400
                            ' gives 50 an hour, 100 doubled, so Cap1 4 yields 400. The two If
                            ' lines exclude each other, so setting both Cap1 and Cap2 leaves Total
                            ' at 0.
                            If .Cap1 <> 0 And .Cap2 = 0 Then .Total = (mTRABAJADOR.SueldoDiario / 8.0) * 2.0 * .Cap1
                            If .Cap1 = 0 And .Cap2 <> 0 Then .Total = .Cap2
                            ' The exempt base is UMA_Diario when the entry is flagged Exento_UMA,
                            ' otherwise SalarioMinimoDf. The ceiling is five of those per
                            ' vBandera: a base of 100 gives 500 with vBandera 1 and 1000 with
                            ' vBandera 2.
                            Dim SALARIO_EXENTO As Double = IIf(.Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim vmontoExentoTiempoExtra As Double = SALARIO_EXENTO * 5 * vBandera
                            ' A worker earning no more than the exempt base has the whole amount
                            ' exempt; Gravado becomes 0 and PGR1 is not touched.
                            If mTRABAJADOR.SueldoDiario <= SALARIO_EXENTO Then
                                mCONCEPTOS.Item("EX10").Total = .Total
                                .Exento = .Total
                                .Gravado = .Total - .Exento
                            ' Otherwise half the amount is exempt as long as that half fits under
                            ' the ceiling: Total 800 with ceiling 500 gives 400 exempt and 400
                            ' added to PGR1. Past the ceiling only the ceiling is exempt: Total
                            ' 1400 gives 500 exempt and 900 to PGR1.
                            ElseIf .Total / 2.0 <= vmontoExentoTiempoExtra Then
                                mCONCEPTOS.Item("EX10").Total = .Total / 2.0
                                mCONCEPTOS.Item("PGR1").Total += (.Total / 2.0)
                                .Exento = .Total / 2.0
                                .Gravado = .Total - .Exento
                            Else
                                mCONCEPTOS.Item("EX10").Total = vmontoExentoTiempoExtra
                                mCONCEPTOS.Item("PGR1").Total += (.Total - vmontoExentoTiempoExtra)
                                .Exento = vmontoExentoTiempoExtra
                                .Gravado = .Total - .Exento
                            End If
                        End If
                    End With
                    With .Item("11")
                        If .Capturado Then
                            ' Concept 11 is paid triple (SueldoDiario / 8 × 3 per unit of Cap1),
                            ' ignores Cap2 and is fully taxable, so all of it goes to PGR1. When
                            ' it is not captured it stays at the 0 set above.
                            .Total = (mTRABAJADOR.SueldoDiario / 8.0) * 3.0 * .Cap1
                            mCONCEPTOS.Item("PGR1").Total += .Total
                            .Exento = 0
                            .Gravado = .Total - .Exento
                        End If
                    End With
                    With .Item("17")
                        If .Capturado Then
                            ' Here the rate is the full SueldoDiario doubled, with no division by
                            ' 8: SueldoDiario 400 and Cap1 1 give 800.
                            If .Cap1 <> 0 And .Cap2 = 0 Then .Total = (mTRABAJADOR.SueldoDiario) * 2.0 * .Cap1
                            If .Cap1 = 0 And .Cap2 <> 0 Then .Total = .Cap2
                            Dim SALARIO_EXENTO As Double = IIf(.Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim vmontoExentoTiempoExtra As Double = SALARIO_EXENTO * 5 * vBandera

                            If mTRABAJADOR.SueldoDiario <= SALARIO_EXENTO Then
                                mCONCEPTOS.Item("EX17").Total = .Total
                                .Exento = .Total
                                .Gravado = .Total - .Exento
                            ElseIf ((.Total / 2.0 + mCONCEPTOS.Item("EX10").Total) <= vmontoExentoTiempoExtra) Then
                                mCONCEPTOS.Item("EX17").Total = .Total / 2.0
                                mCONCEPTOS.Item("PGR1").Total += (.Total / 2.0)
                                .Exento = .Total / 2.0
                                .Gravado = .Total - .Exento
                            Else
                                ' Past the ceiling only the room left after EX10 is exempt:
                                ' ceiling 500 and EX10 300 leave 200 exempt, and the rest of Total
                                ' goes to PGR1.
                                mCONCEPTOS.Item("EX17").Total = vmontoExentoTiempoExtra - mCONCEPTOS.Item("EX10").Total
                                mCONCEPTOS.Item("PGR1").Total += (.Total - mCONCEPTOS.Item("EX17").Total)
                                .Exento = vmontoExentoTiempoExtra - mCONCEPTOS.Item("EX10").Total
                                .Gravado = .Total - .Exento
                            End If
                        End If
                    End With
                    With .Item("18")
                        If .Capturado Then
                            If .Cap1 <> 0 And .Cap2 = 0 Then .Total = (mTRABAJADOR.SueldoDiario) * 2.0 * .Cap1
                            If .Cap1 = 0 And .Cap2 <> 0 Then .Total = .Cap2
                            Dim SALARIO_EXENTO As Double = IIf(.Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim vmontoExentoTiempoExtra As Double = SALARIO_EXENTO * 5 * vBandera
                            If mTRABAJADOR.SueldoDiario <= SALARIO_EXENTO Then
                                mCONCEPTOS.Item("EX18").Total = .Total
                                .Exento = .Total
                                .Gravado = .Total - .Exento
                            Else
                                ' Concept 18 draws on the room left after both EX10 and EX17:
                                ' ceiling 500, EX10 200 and EX17 150 leave 150 for half of this
                                ' Total.
                                If ((.Total / 2.0 + mCONCEPTOS.Item("EX10").Total + mCONCEPTOS.Item("EX17").Total) <= vmontoExentoTiempoExtra) Then
                                    mCONCEPTOS.Item("EX18").Total = .Total / 2.0
                                    mCONCEPTOS.Item("PGR1").Total += (.Total / 2.0)
                                    .Exento = .Total / 2.0
                                    .Gravado = .Total - .Exento
                                Else
                                    mCONCEPTOS.Item("EX18").Total = vmontoExentoTiempoExtra - mCONCEPTOS.Item("EX10").Total - mCONCEPTOS.Item("EX17").Total
                                    mCONCEPTOS.Item("PGR1").Total += (.Total - mCONCEPTOS.Item("EX18").Total)
                                    .Exento = vmontoExentoTiempoExtra - mCONCEPTOS.Item("EX10").Total - mCONCEPTOS.Item("EX17").Total
                                    .Gravado = .Total - .Exento
                                End If
                                ' When no room is left EX18 comes out zero or negative and is set
                                ' to 0.01, while the entry's own Exento keeps the computed value.
                                If mCONCEPTOS.Item("EX18").Total <= 0 Then
                                    mCONCEPTOS.Item("EX18").Total = 0.01
                                End If
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' A failure is shown in a message box and the run continues with whatever totals were
            ' already written. Like the other Functions here it has no Return, so callers get
            ' Nothing.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 20A is either taken from the captured entry or derived from the pending vacation
    ''' balance plus days accrued since the last anniversary. All of it is taxable and is added to
    ''' PGR1. On the computed path Cap1 ends up holding the vacation days, which can seed concept
    ''' 21.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    If .Item("20A").Capturado Then
                        ' A captured Cap1 is a number of days paid at SueldoDiario. Cap2 is a
                        ' ready amount used only when Cap1 is 0, and with both at 0 the total is
                        ' 0.
                        If .Item("20A").Cap1 <> 0 Then
                            .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        Else
                            If .Item("20A").Cap2 <> 0 Then
                                .Item("20A").Total = .Item("20A").Cap2
                            Else
                                .Item("20A").Total = 0
                            End If
                        End If
                        .Item("PGR1").Total += .Item("20A").Total
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    Else
                        ' The pending balance is looked up by the trimmed worker key. The accrual
                        ' is counted from the date fnUltimoAniversario returns for the hire date.
                        Dim DiasVacacionesPendientes As Double = CLS_TRABAJADORc.GetSaldoDiasVacaciones(mTRABAJADOR.Clave.Trim)
                        Dim fechaInicio As Date = fnUltimoAniversario(mTRABAJADOR.FechaIngreso)

                        'Corrección de fecha
                        If mTRABAJADOR.FechaBaja < fechaInicio Then
                            ' When the leaving date falls before that date, the start is moved
                            ' back one year so the span begins at the earlier anniversary.
                            fechaInicio = DateAdd(DateInterval.Year, -1, fechaInicio)
                        End If

                        ' Both ends count, so leaving on the start date gives 1 day; the week
                        ' arguments do not change a day count.
                        Dim vDias As Integer = DateDiff(DateInterval.Day, fechaInicio, mTRABAJADOR.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                        Dim VCantVacaRespecto_Fiscal As Double = mTRABAJADOR.PrestacionVacaciones / 365.0
                        Dim VCantVacaciones_Totales As Double = DiasVacacionesPendientes
                        ' Days earned are PrestacionVacaciones spread over 365. For example, 12
                        ' days a year over 73 days gives 2.4; with 3 pending days that is 5.4,
                        ' which at SueldoDiario 400 is 2160.
                        VCantVacaciones_Totales += VCantVacaRespecto_Fiscal * vDias
                        Dim montoVacacionesProporcion As Double = VCantVacaciones_Totales * mTRABAJADOR.SueldoDiario
                        Dim montoPrimaVacacFiscal = .Item("20A").Total * (mTRABAJADOR.PrestacionPrimaVacacional / 100.0)
                        ' Cap1 keeps the fractional day count, not the amount, so concept 21 can
                        ' be fed days below.
                        .Item("20A").Cap1 = VCantVacaciones_Totales
                        .Item("20A").Total = montoVacacionesProporcion
                        .Item("PGR1").Total += montoVacacionesProporcion
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    End If
                    ' Concept 21 receives these days only when it has no Cap1 and is not captured.
                    ' Marking it captured makes p_21_PRIMA_VACACIONAL_FIN_ take its captured path,
                    ' so 20A must run before 21.
                    If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                        mCONCEPTOS.Item("21").Cap1 = mCONCEPTOS.Item("20A").Cap1
                        mCONCEPTOS.Item("21").Capturado = True
                    End If
                Catch ex As Exception
                    MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' The vacation premium takes one of two routes. A captured 21 gets Cap2 from f_pvaca and is
    ''' computed by p_21_PRIMA_VACACIONAL_CAPTURADA_; otherwise p_21_PRIMA_VACACIONAL_PROPORCIONAL_
    ''' does the work. The With blocks add nothing because every member is fully qualified.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("21").Capturado Then
                        mCONCEPTOS.Item("21").Cap2 = mTRABAJADOR.f_pvaca
                        p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    Else
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 30 is a captured amount or a share of PrestacionAguinaldo for the days in the
    ''' leaving year, less counted absences. Its exempt part is limited by 30 minimum wages less
    ''' what EX30 already exempted this year, and the rest is added to PGR2.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    If .Item("30").Capturado Then
                        ' Unlike 20A, a captured Cap1 here is an amount, not days; Cap2 is used
                        ' only when Cap1 is 0.
                        If .Item("30").Cap1 <> 0 Then
                            .Item("30").Total = .Item("30").Cap1
                        Else
                            If .Item("30").Cap2 <> 0 Then
                                .Item("30").Total = .Item("30").Cap2
                            Else
                                .Item("30").Total = 0
                            End If
                        End If
                    Else
                        ' The day and month are both 01, so the string gives January 1 of the
                        ' leave year under either day-first or month-first culture. The
                        ' year comes from the leave date.
                        Dim vinicioLaboral As Date = "01/01/" & mTRABAJADOR.FechaBaja.Year.ToString
                        ' A worker hired during the leaving year is counted from the hire date
                        ' instead of January 1.
                        If mTRABAJADOR.FechaIngreso >= vinicioLaboral Then
                            vinicioLaboral = mTRABAJADOR.FechaIngreso
                        End If
                        Dim f As Integer = 0
                        ' Each absence row of type F, P, X or S between the start and the leaving
                        ' date takes off one day; with no absence table nothing is subtracted.
                        Dim ds As DataTable = mTRABAJADOR.GetAusentismos
                        If Not ds Is Nothing Then
                            Dim Cadmovto As String
                            ' Dates go between # signs in MM/dd/yyyy, the form DataTable.Select
                            ' expressions read regardless of the current culture.
                            Cadmovto = "(fecha_ausentismo>=#" & Format(vinicioLaboral, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mTRABAJADOR.FechaBaja, "MM/dd/yyyy") & _
                                "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                            f = ds.Select(Cadmovto).Length
                        End If
                        Dim dias As Integer = DateDiff(DateInterval.Day, vinicioLaboral, mTRABAJADOR.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                        dias = dias - f
                        ' The +1 makes both ends count, and a leaving date before the start gives
                        ' 0 instead of a negative count. January 1 to March 31 is 89 by DateDiff;
                        ' less 2 absences that is 87, plus 1 gives 88.
                        dias = IIf(mTRABAJADOR.FechaBaja >= vinicioLaboral, dias + 1, 0)
                        Dim VCantVacaRespecto_Fiscal As Double = mTRABAJADOR.PrestacionAguinaldo / 365.0
                        ' With 15 days of PrestacionAguinaldo over 88 days, 15/365 × 88 ≈ 3.62
                        ' days, about 1446.58 at SueldoDiario 400. Cap1 keeps the days and Total
                        ' the amount.
                        Dim montoAguinaldo As Double = VCantVacaRespecto_Fiscal * dias * mTRABAJADOR.SueldoDiario   'vImporteAguinaldo
                        .Item("30").Cap1 = VCantVacaRespecto_Fiscal * dias
                        .Item("30").Total = montoAguinaldo
                    End If
                    ' The exempt ceiling is 30 times GetSalarioMinimo_ less the EX30 already used
                    ' this year, never below 0: a minimum of 200 gives 6000, and with 1000 already
                    ' used 5000 remains.
                    Dim Minimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                    Minimo -= mANUALES.Item("EX30").AcumuladoAnual
                    Minimo = IIf(Minimo < 0, 0, Minimo)
                    ' Above the ceiling, the ceiling is exempt and the excess goes to PGR2;
                    ' otherwise the whole amount is exempt and PGR2 gains 0. This split applies to
                    ' captured amounts too.
                    If .Item("30").Total > Minimo Then
                        .Item("EX30").Total = Minimo
                        .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                        .Item("30").Exento = Minimo
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    Else
                        .Item("EX30").Total = .Item("30").Total
                        .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    End If
                Catch ex As Exception
                    MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
                End Try
            End With
        End With
    End Function
    ''' <summary>
    ''' Concept 32 is filled from a captured entry unless ClaveFiniquito is F05. Otherwise it takes
    ''' the first nonzero of AntiguedadMonto, IndemnizacionMeses, IndeminizacionDias and
    ''' AntiguedadDias from mFINIQUITO, with days in Cap1 and the amount in Total. Exento, Gravado
    ''' and the PGR totals are not set here.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        With mCONCEPTOS.Item("32")
            Try
                ' For a captured entry, Cap1 is days at SueldoDiario; failing that, Cap2 and then
                ' Cap3 are amounts; with all three at 0 the total is 0. F05 skips this even when
                ' captured and goes to the last branch.
                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If .Cap1 <> 0 Then
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                ElseIf mFINIQUITO.ClaveFiniquito <> "F05" Then
                    ' A ready amount is turned back into days: 12000 at SueldoDiario 400 gives
                    ' Cap1 30. If all four sources are 0, Cap1 and Total keep their previous
                    ' values.
                    If (mFINIQUITO.AntiguedadMonto <> 0) Then
                        .Cap1 = (mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario)
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf (mFINIQUITO.IndemnizacionMeses <> 0) Then
                        ' The days come from IndemnizacionMeses × 30.
                        .Cap1 = ((mFINIQUITO.IndemnizacionMeses) * 30)
                        ' Three months give 90 days, which is 36000 at SueldoDiario 400.
                        .Total = ((mFINIQUITO.IndemnizacionMeses) * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf (mFINIQUITO.IndeminizacionDias <> 0) Then
                        .Cap1 = (mFINIQUITO.IndeminizacionDias)
                        .Total = (mFINIQUITO.IndeminizacionDias) * mTRABAJADOR.SueldoDiario
                    ElseIf (mFINIQUITO.AntiguedadDias <> 0) Then
                        ' AntiguedadDias is the last source tried, so it is used only when the
                        ' amount, months and days are all 0.
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' For F05 the daily rate is the entry's Cap3 instead of SueldoDiario, with the
                    ' same order of sources. Cap3 must already hold that rate, and this branch is
                    ' taken whether or not the entry is captured.
                    If (mFINIQUITO.AntiguedadMonto <> 0) Then
                        .Cap1 = (mFINIQUITO.AntiguedadMonto / .Cap3)
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf (mFINIQUITO.IndemnizacionMeses <> 0) Then
                        .Cap1 = ((mFINIQUITO.IndemnizacionMeses) * 30)
                        .Total = ((mFINIQUITO.IndemnizacionMeses) * 30) * .Cap3
                    ElseIf (mFINIQUITO.IndeminizacionDias <> 0) Then
                        .Cap1 = (mFINIQUITO.IndeminizacionDias)
                        .Total = (mFINIQUITO.IndeminizacionDias) * .Cap3
                    ElseIf (mFINIQUITO.AntiguedadDias <> 0) Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = mFINIQUITO.AntiguedadDias * .Cap3
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Concept 32A is a captured amount or AntiguedadDias days per year of Antiguedad paid at
    ''' SueldoDiario. All of it is taxable and added to PGR3.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim Minimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                If mCONCEPTOS.Item("32A").Capturado Then
                    If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                        ' A captured Cap1 is an amount here, not days; Cap2 is used only when Cap1
                        ' is 0.
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1
                    Else
                        If mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                            mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                        Else
                            mCONCEPTOS.Item("32A").Total = 0
                        End If
                    End If
                Else
                    ' Dividing by 365 and multiplying Antiguedad by 365 cancel out, so Cap1 is
                    ' AntiguedadDias × Antiguedad: 20 days for 5 years gives 100 days, which is
                    ' 40000 at SueldoDiario 400.
                    mCONCEPTOS.Item("32A").Cap1 = (mFINIQUITO.AntiguedadDias / 365.0) * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * (mFINIQUITO.AntiguedadDias / 365.0) * (mTRABAJADOR.Antiguedad * 365)
                End If

                ' The amount, captured or computed, is added to PGR3 in full and counted as
                ' taxable with no exempt share.
                .Item("PGR3").Total += .Item("32A").Total
                mCONCEPTOS.Item("32A").Exento = 0
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 32B is set only when captured, taking Cap1 as its amount. Otherwise its Total is
    ''' left as found, and no exempt or taxable split is made here.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado Then
                    mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 33 pays days at SueldoDiario capped at twice GetSalarioMinimo_. A captured Cap1
    ''' gives the days, Cap2 is an uncapped ready amount, and otherwise PrimaAntiguedad days per
    ''' year of Antiguedad are used. Nothing is added to the PGR totals here.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim Salario_Minimo_Zona As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            If mCONCEPTOS.Item("33").Capturado Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' The rate is capped at two minimum wages: with a minimum of 200, SueldoDiario
                    ' 500 is paid at 400, while SueldoDiario 350 stays at 350.
                    If mTRABAJADOR.SueldoDiario > Salario_Minimo_Zona * 2 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (Salario_Minimo_Zona * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                Else

                    ' Cap2 is taken as an amount as it stands, so the two-minimum cap does not
                    ' apply to it.
                    If mCONCEPTOS.Item("33").Cap2 <> 0 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                    Else
                        mCONCEPTOS.Item("33").Total = 0
                    End If
                End If
            Else
                If mTRABAJADOR.SueldoDiario > Salario_Minimo_Zona * 2 Then

                    ' Cap1 holds PrimaAntiguedad, the days per year, not the total days. The Total
                    ' also multiplies by Antiguedad: rate 400, 12 days and 5 years give 24000.
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Total = ((Salario_Minimo_Zona * 2) * mFINIQUITO.PrimaAntiguedad) * mTRABAJADOR.Antiguedad
                Else
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 44 is fully exempt: a captured Cap1, Cap2 or Cap3 amount, or else balance 54 plus
    ''' concept 42 of this run. EX44 is assigned its exempt amount, which p_44A then adds to, so 44
    ''' has to run first.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                    ' A captured amount is exempt in full and becomes EX44 by plain assignment.
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    ' Without balance 54, Total and Exento are not reset, and concept 42 is added
                    ' onto whatever they already held.
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works like 44 but reads balance 54A and adds to EX44 instead of replacing it, so EX44 ends
    ''' as the sum of both funds. Running it before 44 would let 44 overwrite this share.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total += .Exento
                Else

                    If mSALDOS.Item("54A") IsNot Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
                    End If
                    ' Concept 42 is added here too, so one 42 amount counts in both funds:
                    ' balances 3000 and 3000 with a 42 of 200 give 3200 each and an EX44 of 6400.
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total += .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 45 is a captured Cap1, or SueldoDiario times days times a factor from gPARAMS02
    ''' chosen by worker type. The result is capped at 30 minimum wages and rounded to a whole unit.
    ''' It is then split into EX49, which is also added to EXEN, and a taxable rest added to PGR1.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        With mPERIODO
            With mTRABAJADOR
                With mCONCEPTOS
                    Try
                        ' Days are the sum of the two counts returned for the previous and the
                        ' current month of MesAcumula within Ejercicio, looked up by the trimmed
                        ' worker key.
                        Dim dias As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                        dias += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                        ' The implicit Double to Integer conversion rounds to nearest with halves
                        ' to even, so 10.5 becomes 10. The unrounded dias still decides whether
                        ' anything is computed.
                        Dim Dias_Int As Integer = dias
                        Dim PeriodoMensual As Double = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * 30

                        ' The monthly cap is rounded to a whole amount: a minimum of 207.44 gives
                        ' 6223.2, rounded to 6223.
                        PeriodoMensual = Math.Round(PeriodoMensual, 0)
                        Dim vFactorValesDespensa As Double
                        Dim vValesDespensa As Double = 0.0
                        ' Clearing 45 first means a zero amount leaves 45 at 0 rather than a stale
                        ' value.
                        .Item("45").Total = 0
                        If .Item("45").Capturado Then
                            vValesDespensa = .Item("45").Cap1
                        Else
                            If dias <> 0 Then
                                ' Only the first character of the trimmed type is checked: any
                                ' type starting with S uses ValesDespensaSp, and all others use
                                ' ValesDespensaCp.
                                If Mid$(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                    vFactorValesDespensa = gPARAMS02.ValesDespensaSp
                                    vValesDespensa = mTRABAJADOR.SueldoDiario * Dias_Int * vFactorValesDespensa
                                Else
                                    vFactorValesDespensa = gPARAMS02.ValesDespensaCp
                                    vValesDespensa = mTRABAJADOR.SueldoDiario * Dias_Int * vFactorValesDespensa
                                End If
                            End If
                        End If
                        ' A zero amount adds nothing to EX49, EXEN or PGR1. A captured Cap1 is
                        ' capped and rounded like a computed one.
                        If vValesDespensa <> 0 Then
                            If vValesDespensa > PeriodoMensual Then vValesDespensa = PeriodoMensual
                            ' Only a fraction above one half rounds up: 1234.51 becomes 1235 and
                            ' 1234.5 becomes 1234. Decimal.Truncate works on the Double converted
                            ' to Decimal.
                            If (vValesDespensa - (Decimal.Truncate(vValesDespensa))) > 0.5 Then
                                vValesDespensa = Decimal.Truncate(vValesDespensa) + 1
                            Else
                                vValesDespensa = Decimal.Truncate(vValesDespensa)
                            End If
                            .Item("45").Total = vValesDespensa
                            ' The capped amount is at most the whole-number cap, and rounding up
                            ' only happens below it. A positive Total therefore never exceeds
                            ' PeriodoMensual, so it ends wholly exempt and PGR1 gains 0.
                            Dim vExentoVales As Double = IIf(.Item("45").Total <= PeriodoMensual, .Item("45").Total, PeriodoMensual)
                            .Item("EX49").Total = vExentoVales
                            .Item("EXEN").Total += .Item("EX49").Total
                            .Item("PGR1").Total += .Item("45").Total - .Item("EX49").Total
                            .Item("45").Exento = vExentoVales
                            .Item("45").Gravado = .Item("45").Total - .Item("45").Exento
                        End If
                    Catch ex As Exception
                        MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
                    End Try
                End With
            End With
        End With
    End Function

    ''' <summary>
    ''' Concept 49Y is the first nonzero of a captured Cap1, Cap2 or Cap3, or 0. When not captured
    ''' it takes the balance of 64 if that balance exists, and otherwise stays unchanged.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("49Y").Capturado Then
                    If .Item("49Y").Cap1 <> 0 Then
                        .Item("49Y").Total = .Item("49Y").Cap1
                    Else
                        If .Item("49Y").Cap2 <> 0 Then
                            .Item("49Y").Total = .Item("49Y").Cap2
                        Else
                            If .Item("49Y").Cap3 <> 0 Then
                                .Item("49Y").Total = .Item("49Y").Cap3
                            Else
                                .Item("49Y").Total = 0
                            End If
                        End If
                    End If
                Else
                    ' The amount is read from balance 64.
                    If mSALDOS.Item("64") IsNot Nothing Then
                        .Item("49Y").Total = mSALDOS.Item("64").Saldo
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 49Z is set only from a captured entry, using the first nonzero of Cap1, Cap2 or
    ''' Cap3, or 0. When not captured its Total stays as found.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("49Z").Capturado Then
                    If .Item("49Z").Cap1 <> 0 Then
                        .Item("49Z").Total = .Item("49Z").Cap1
                    Else
                        If .Item("49Z").Cap2 <> 0 Then
                            .Item("49Z").Total = .Item("49Z").Cap2
                        Else
                            If .Item("49Z").Cap3 <> 0 Then
                                .Item("49Z").Total = .Item("49Z").Cap3
                            Else
                                .Item("49Z").Total = 0
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function


#Region " ------------------------ IMPUESTOS  --------------------------------"
    'IMPUESTOS
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Projects the month's taxable base from PGR1 and looks up the tax and credit rows for
        ' that base. It subtracts what was already booked this month and spreads the remainder
        ' over the periods left. A positive difference becomes 51; a negative one is cleared
        ' unless 51 or 51A is captured.
        With mTRABAJADOR
            With mPERIODO
                With mCONCEPTOS
                    Try
                        Dim limInf As Double
                        Dim cuotaFija As Double
                        Dim Porcen As Double
                        Dim totalImpuestoTabla As Double
                        Dim totalCredSal As Double
                        Dim difImpuestoCred As Double

                        Dim factor As Integer
                        Dim base_gravable As Double

                        ' factor counts the periods left in the month, including this one: with 2
                        ' periods and the current one being 1 it is 2. A current sequence past the
                        ' month's count falls back to 1.
                        factor = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                        If factor <= 0 Then factor = 1
                        If .Item("PGR1").Capturado Then
                            .Item("PGR1").Total = .Item("PGR1").Cap1
                            base_gravable = .Item("PGR1").Total
                        Else
                            ' Not captured, the base is this period's PGR1 repeated for every
                            ' remaining period plus the month's PGR1 already accumulated: 5000 × 2
                            ' + 4000 = 14000. A captured PGR1 replaces both its Total and the
                            ' base, with no projection.
                            base_gravable = .Item("PGR1").Total * factor + mANUALES.Item("PGR1").AcumuladoMensual
                        End If

                        Dim tablaISR As CLS_TABLAS_IMPUESTOS
                        Dim tablaSUBS As CLS_TABLAS_IMPUESTOS
                        Dim tablaCRED As CLS_TABLAS_IMPUESTOS

                        ' The tax row and the credit row are chosen by the same projected base.
                        tablaISR = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(base_gravable)
                        tablaSUBS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(base_gravable)
                        tablaCRED = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(base_gravable)
                        If mCONCEPTOS.Item("IMP1").Capturado Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        Else
                            limInf = tablaISR.LimiteInferior
                            cuotaFija = tablaISR.CuotaFija
                            Porcen = tablaISR.Excedente / 100.0
                            ' Tax is the fixed fee plus the rate on the excess over the lower
                            ' limit: with limit 10000, fee 1000 and 20 %, a base of 14000 gives
                            ' 1800. Less the month's IMP1 already booked, say 700, that leaves
                            ' 1100.
                            totalImpuestoTabla = ((base_gravable - limInf) * Porcen) + cuotaFija

                            .Item("IMP1").Total = totalImpuestoTabla - mANUALES.Item("IMP1").AcumuladoMensual
                        End If

                        If .Item("CRED").Capturado Then
                            .Item("CRED").Total = .Item("CRED").Cap1
                        Else
                            totalCredSal = tablaCRED.CuotaFija

                            ' The credit is the fixed amount of its row less the month's CRED
                            ' already booked: 200 − 100 = 100.
                            .Item("CRED").Total = totalCredSal - mANUALES.Item("CRED").AcumuladoMensual
                        End If

                        ' The difference is divided by factor before IMP1 and CRED are divided
                        ' themselves, so it equals their difference after division: (1100 − 100) /
                        ' 2 = 500 goes to 51.
                        difImpuestoCred = (.Item("IMP1").Total - .Item("CRED").Total) / factor

                        .Item("IMP1").Total = .Item("IMP1").Total / factor
                        .Item("CRED").Total = .Item("CRED").Total / factor
                        If difImpuestoCred > 0 Then
                            .Item("51").Total = difImpuestoCred
                            .Item("51A").Total = 0
                        Else
                            .Item("51").Total = 0
                            .Item("51A").Total = difImpuestoCred
                        End If
                        ' Any nonzero 51A clears both, so a credit above the tax leaves 51 and 51A
                        ' at 0 unless a captured value follows.
                        If .Item("51A").Total <> 0 Then
                            .Item("51").Total = 0
                            .Item("51A").Total = 0
                        End If
                        ' Captured values are applied last. If both 51 and 51A are captured, 51A
                        ' is kept and 51 is set to 0.
                        If .Item("51").Capturado Then
                            .Item("51").Total = .Item("51").Cap1
                            .Item("51A").Total = 0
                        End If
                        If .Item("51A").Capturado Then
                            .Item("51A").Total = .Item("51A").Cap1
                            .Item("51").Total = 0
                        End If
                    Catch ex As Exception
                        MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
                    End Try
                End With
            End With
        End With
    End Function

    ''' <summary>
    ''' Concept 53 copies the current Total of 45 unless captured, so it matches 45 only when
    ''' p_45_ValesDespensa_FIN has already run in the same calculation.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 54B is a captured amount or balances 54 and 54A plus concept 42 twice (once per
    ''' fund), less what 54B already paid this year: 3000 + 3000 + 200 × 2 − 1000 = 5400. The
    ''' computed path runs only when balance 54 exists; otherwise Total stays as found.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim yaPagado As Double = mANUALES.Item("54B").AcumuladoAnual
            With mCONCEPTOS
                With mCONCEPTOS.Item("54B")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        Else
                            If .Cap2 <> 0 Then
                                .Total = .Cap2
                            Else
                                If .Cap3 <> 0 Then
                                    .Total = .Cap3
                                Else
                                    .Total = 0
                                End If
                            End If
                        End If
                    Else
                        If mSALDOS.Item("54") IsNot Nothing Then
                            .Total = mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo + mCONCEPTOS.Item("42").Total * 2 - yaPagado
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

#End Region

#Region " ------------------------ TOTALES CONCEPTOS ----------------------------"

    ''' <summary>
    ''' DVIG is Cap1 when the entry is captured or Cap1 is nonzero. Otherwise it is DiasTrabajados
    ''' less the vacation days in DVAC, limited to 15 days when PagoConfianza is on, the worker type
    ''' is not SA and the period is a month end. The result is clamped at 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        With mTRABAJADOR
            Try
                '****************************************************************************
                '   C_DVIG - DIAS VIGENTES
                '****************************************************************************
                With mCONCEPTOS
                    If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                        .Item("DVIG").Total = .Item("DVIG").Cap1
                    Else
                        If gPARAMS02.PagoConfianza Then
                            With mPERIODO
                                If mTRABAJADOR.TipoTrabajador.Trim <> "SA" And .IsMesFin Then
                                    ' The 15-day limit applies only when the period has at least
                                    ' 15 days and more than 15 were worked: period Dias 16,
                                    ' DiasTrabajados 16 and DVAC 2 give 15 − 2 = 13.
                                    ' DiasTrabajados 15 reaches 13 by the other path.
                                    If .Dias >= 15 And mTRABAJADOR.DiasTrabajados > 15 Then
                                        mCONCEPTOS.Item("DVIG").Total = 15 - mCONCEPTOS.Item("DVAC").Total
                                    Else
                                        mCONCEPTOS.Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - mCONCEPTOS.Item("DVAC").Total
                                    End If
                                Else
                                    mCONCEPTOS.Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - mCONCEPTOS.Item("DVAC").Total
                                End If
                            End With
                        Else
                            .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                        End If
                    End If
                    ' DVAC above the worked days gives a negative count, which is clamped to 0.
                    If .Item("DVIG").Total < 0 Then
                        .Item("DVIG").Total = 0
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Counts absence rows of types F, I, O, P, R, S and PE between the period's cut-off dates and
    ''' stores the count in DAUS. It then takes that count off DVIG, clamped at 0, so DVIG must
    ''' already be computed.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                '************************************************************************************************
                '   C_DAUS - DIAS AUSENTISMOS (DIAS DE FALTAS,PERMISOS,RETARDOS,SUSPENCIONS,DESCANSOS X VACAC)
                '************************************************************************************************
                With mCONCEPTOS
                    With mPERIODO
                        ' The month before the cut-off wraps at January: month 1 gives MesAnt 12
                        ' of the previous year.
                        Dim MesAnt As Integer = CInt(.FechaCorteFinal.Month.ToString) - 1
                        Dim YearAnt As Integer = .FechaCorteFinal.Year.ToString
                        If MesAnt <= 0 Then
                            MesAnt = 12
                            YearAnt = YearAnt - 1
                        End If

                        ' The strings for day 23 of the previous month and day 22 of the cut-off
                        ' month become Date values through the current culture's parsing.
                        Dim FechaCorteInicial As Date = "23" & "/" & MesAnt & "/" & YearAnt
                        Dim FechaCorteFinal As Date = "22" & "/" & .FechaCorteFinal.Month.ToString & "/" & .FechaCorteFinal.Year.ToString
                        Dim dt As DataTable

                        Dim sel As String
                        Dim nreg As Integer
                        dt = mTRABAJADOR.GetAusentismos
                        If dt IsNot Nothing Then

                            ' Inside With mPERIODO, .FechaCorteInicial and .FechaCorteFinal are
                            ' the period's own properties, so the filter uses the period's cut-off
                            ' dates. The # dates in MM/dd/yyyy are the form DataTable.Select
                            ' reads.
                            sel = "(fecha_ausentismo>=#" & Format(.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(.FechaCorteFinal, "MM/dd/yyyy") & _
                                "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                            nreg = dt.Select(sel).Length

                        End If
                        ' nreg stays 0 when there is no absence table, because a VB Integer starts
                        ' at 0.
                        mCONCEPTOS.Item("DAUS").Total = 0
                        mCONCEPTOS.Item("DAUS").Total = nreg
                        ' Each counted row removes one day: DVIG 13 with 2 rows becomes 11.
                        mCONCEPTOS.Item("DVIG").Total -= mCONCEPTOS.Item("DAUS").Total
                        If mCONCEPTOS.Item("DVIG").Total < 0 Then
                            mCONCEPTOS.Item("DVIG").Total = 0
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net pay is PERC − DEDU rounded to a whole amount. The rounding difference goes to REDO and
    ''' onto DEDU so that PERC − DEDU still equals TOTA: 1234.56 becomes 1235 with REDO −0.44, and
    ''' DEDU drops by 0.44.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                Dim vExedenteRedondeo As Double
                Dim vTOTA As Double
                ' Math.Round without a mode rounds halves to even: 1234.5 gives 1234 and 1235.5
                ' gives 1236.
                vTOTA = Math.Round(.Item("TOTA").Total, 0)
                vExedenteRedondeo = .Item("TOTA").Total - vTOTA
                ' REDO is rounded to cents to drop floating-point residue left by the subtraction.
                vExedenteRedondeo = Math.Round(vExedenteRedondeo, 2)
                .Item("REDO").Total = vExedenteRedondeo
                .Item("TOTA").Total = vTOTA
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Passes the exemption of the indemnity concepts to EXENTOS_INDEMNIZACION_G_ and reports a
    ''' failure without stopping the run. The driver calls it after 32, 32A, 32B and 33, so their
    ''' totals are already set.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "  ---- FUNCION PROCESAR CALCULO  -----------------------------------------------"

    ''' <summary>
    ''' Runs the whole leaving calculation in a fixed order. First come day counts, then each
    ''' perception, the indemnity exemption and the savings funds. Next it totals perceptions,
    ''' exempt and taxable amounts and applies balances and deductions. Last come the tax by the
    ''' ISPTProyectaPeriodo method, the remaining deductions, provisions and final totals. Unlike
    ''' the steps defined in this class, it shows the message and then rethrows, so the caller sees
    ''' the failure.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                         ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO, _
                         ByVal LiqPrestamos As Boolean)

        Try
            '**************************************************************************
            'PROCESAR DIAS POR CLASIFICACION DE ESTATUS  (NO REQUIERE ALTERACION)
            '**************************************************************************
            c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'Faltas Injust
            c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'Permiso a cuenta de Solidarios
            c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'Permisos s/ sueldo
            c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'Retardos
            c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'Suspensiones
            '******************************************************
            c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '******************************************************
            c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '******************************************************
            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '*************************************************************************
            '   PROCESAR CONCEPTOS DE NOMINA
            '*************************************************************************
            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            '************************************************************
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' 20A must come before 21 because it may mark 21 as captured and fill its Cap1 with
            ' the vacation days.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The year-end bonus reads mANUALES for the EX30 already exempted this year.
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            'Proc. Exento de Indemnizacion
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Concept 42 is computed here before 44 and 44A, which both add its Total.
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            ' 44 assigns EX44 and 44A adds to it, so this order keeps both shares.
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' PERC, EXEN and PGR1 are totalled before the tax step reads PGR1; PERC is totalled
            ' again near the end, after the deductions.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            '**********************************************
            'VALIDACION DE PROYECTAR ISPT POR UN PERIODO
            '1.- ISPT MENSUAL A PARTIR DE PERCEPCIONES DIARIAS
            '2.- ISPT MENSUAL APARTIR DEL ACUMULADO DIARIO
            With gPARAMS02
                ' Values 1, 2 and 3 choose the tax method, and any other value skips the tax step
                ' entirely.
                Select Case .ISPTProyectaPeriodo
                    Case 1
                        d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 2
                        d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 3
                        'Proyeccion por REGLAMENTO ISPT
                        d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End Select
            End With
            'ISPT

            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Perceptions and deductions are totalled again so the closing steps work on the final
            ' figures.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
            ' A bare Throw passes the same exception on with its original stack trace.
            Throw
        End Try
    End Sub


#End Region


End Class
