' Payroll concept calculators for a partial class: each p_ method reads the captured values Cap1,
' Cap2 and Cap3 of one concept in the shared concept collection and the worker's daily salary,
' sets that concept's Total, Exento and Gravado, and adds to the running aggregates PGR1 (taxable)
' and EXEN (exempt). Because they share those aggregates, a caller runs them in sequence over one
' collection per worker and period, and order matters: p_20 and p_20A must run before the
' proportional prima vacacional, which reads their totals. Errors are shown in a message box and
' swallowed, so any aggregate already updated before a failure stays updated.
Imports LORVAVEX.ESPIRIT.CONEXIONBASE
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports System.Windows.Forms
Imports MINETRA.API_CORE.UTILERIAS

Partial Public Class CLS_TELBEREN
    Implements I_FORMULARIO

    ''' <summary>
    ''' Returns a four-slot array for holiday pay: slot 0 the double-pay total, slot 1 the exempt
    ''' part and slot 2 the taxable part; slot 3 is never set. With Dias of zero or less all slots
    ''' stay 0, and if an exception is caught the function returns Nothing.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        Dim mResultados(3) As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    If Dias > 0 Then

                        Dim _Minimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                        ' Rounds fractional days up for the cap, so 2.5 days counts as 3 and 2.0
                        ' stays 2; the incoming nExentos value is discarded.
                        nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                        Dim Monto_Topado As Double = _Minimo * 5 * nExentos

                        mResultados(0) = (mTRABAJADOR.SueldoDiario * 2) * Dias

                        ' A worker earning at or below the minimum gets the whole amount exempt;
                        ' otherwise half is exempt up to the cap. Example: SueldoDiario 300,
                        ' minimum 200, Dias 2 gives a total of 1200 and a cap of 2000; half is
                        ' 600, which is within the cap, so slots 1 and 2 get 600 each.
                        If (mTRABAJADOR.SueldoDiario) <= _Minimo Then
                            mResultados(1) = mResultados(0)
                        ElseIf (mResultados(0) / 2) <= Monto_Topado Then
                            mResultados(1) = mResultados(0) / 2
                            mResultados(2) = mResultados(0) / 2
                        Else
                            mResultados(1) = Monto_Topado
                            mResultados(2) = mResultados(0) - Monto_Topado
                        End If
                    End If
                End With
            End With
            Return mResultados
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 as the amount, all of it taxable. If all
    ''' three are zero the existing Total is kept and still added to PGR1.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If .Item("12").Cap1 <> 0 Then
                    .Item("12").Total = .Item("12").Cap1
                ElseIf .Item("12").Cap2 <> 0 Then
                    .Item("12").Total = .Item("12").Cap2
                ElseIf .Item("12").Cap3 <> 0 Then
                    .Item("12").Total = .Item("12").Cap3
                End If

                .Item("PGR1").Total += .Item("12").Total

                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-nonzero capture rule as p_12: the whole amount goes to PGR1 and nothing is
    ''' exempt; a previous Total is reused when no capture is nonzero.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("13").Cap1 <> 0 Then
                    .Item("13").Total = .Item("13").Cap1
                ElseIf .Item("13").Cap2 <> 0 Then
                    .Item("13").Total = .Item("13").Cap2
                ElseIf .Item("13").Cap3 <> 0 Then
                    .Item("13").Total = .Item("13").Cap3
                End If

                .Item("PGR1").Total += .Item("13").Total
                .Item("13").Exento = 0
                .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-nonzero capture rule as p_12, applied to concept 13A and fully taxable.
    ''' </summary>
    Public Function p_13A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("13A").Cap1 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap1
                ElseIf .Item("13A").Cap2 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap2
                ElseIf .Item("13A").Cap3 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap3
                End If

                .Item("PGR1").Total += .Item("13A").Total

                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13A_GRATIFICACION_ESPECIAL_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 is the taxable amount and Cap2 the exempt amount, so unlike the other concepts, both
    ''' captures are used together here rather than one replacing the other.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mMonto, mExento As Double
                If .Item("14").Cap1 <> 0 Then
                    mMonto = .Item("14").Cap1
                End If
                If .Item("14").Cap2 <> 0 Then
                    mExento = .Item("14").Cap2
                End If
                .Item("14").Total = mMonto + mExento ' PARA QUE VAYA AL DETALLE SE SUMAN
                ' Only the taxable part feeds PGR1 and only the exempt part feeds EXEN, so the
                ' combined Total is counted once in each aggregate.
                .Item("PGR1").Total += mMonto
                .Item("EXEN").Total += mExento
                .Item("14").Exento = mExento
                .Item("14").Gravado = mMonto
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays Cap1 shifts at double the daily salary, for example 3 shifts with SueldoDiario 400 give
    ''' 2400. When captured with Cap1 of 0, Total is forced to 0, which the formula would also
    ''' produce.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = (.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2))   'horas capturadas por el SueldoDiario
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = (.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2))   'horas capturadas por el SueldoDiario
                End If

                .Item("PGR1").Total += .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-nonzero capture rule as p_12, applied to concept 16 and fully taxable.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("16").Cap1 <> 0 Then
                    .Item("16").Total = .Item("16").Cap1
                ElseIf .Item("16").Cap2 <> 0 Then
                    .Item("16").Total = .Item("16").Cap2
                ElseIf .Item("16").Cap3 <> 0 Then
                    .Item("16").Total = .Item("16").Cap3
                End If

                .Item("PGR1").Total += .Item("16").Total
                .Item("16").Exento = 0
                .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes Sunday premium from a count of Sundays, with Cap2 taking priority over Cap1. Among
    ''' the aggregates it writes only EX19, not PGR1 or EXEN. Any early exit leaves the existing
    ''' Total, Exento and Gravado untouched.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Nothing is done when neither capture is set and the concept is not flagged
                    ' as captured.
                    If (.Item("19").Cap1 = 0 And .Item("19").Cap2 = 0) And Not .Item("19").Capturado Then
                        Exit Function
                    End If
                    Dim mMONTO As Double
                    ' A nonzero Double is treated as True here. The Cap2 path skips the
                    ' worker-type, department, position and rest-day exclusions applied in the
                    ' Cap1 path.
                    If .Item("19").Cap2 Then
                        .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        ' The daily exemption base is the UMA or the DF minimum wage, depending on
                        ' the concept's Exento_UMA flag, and it is multiplied by the number of
                        ' Sundays.
                        Dim Valor_UMA_Diario As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If .Item("19").Total > Valor_UMA_Diario * .Item("19").Cap2 Then
                            .Item("EX19").Total = Valor_UMA_Diario * .Item("19").Cap2
                            .Item("19").Exento = Valor_UMA_Diario * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If

                    ElseIf .Item("19").Cap1 Then

                        ' InStr returns a nonzero position on a match. The key is wrapped in
                        ' commas so that one code cannot match inside another, which means each
                        ' parameter list must also begin and end with a comma for its first and
                        ' last entries to match.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        '//aqui cancelamos la prima dominical para los departamentos que no  cubran
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        '//aqui cancelamos la prima dominical si su descanso es domingo
                        If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        ' Example: 4 Sundays, SueldoDiario 500 and PrimaDominical 0.25 give 500.
                        ' With an exemption base of 100, the limit is 400, so Exento is 400 and
                        ' Gravado is 100.
                        .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim Valor_UMA_Diario As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If .Item("19").Total > Valor_UMA_Diario * .Item("19").Cap1 Then
                            .Item("EX19").Total = Valor_UMA_Diario * .Item("19").Cap1
                            .Item("19").Exento = Valor_UMA_Diario * .Item("19").Cap1
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation pay uses the first nonzero of Cap1, Cap2 and Cap3 as days times the daily salary.
    ''' Only Cap1 is also recorded as vacation days in DVAC; otherwise a positive DVAC total already
    ''' present supplies the days.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20").Cap1 <> 0 Then
                        .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Total = .Item("20").Cap1
                    ElseIf .Item("20").Cap2 <> 0 Then
                        .Item("20").Total = .Item("20").Cap2 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("20").Cap3 <> 0 Then
                        .Item("20").Total = .Item("20").Cap3 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("DVAC").Total > 0 Then

                        .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total

                    End If

                    If .Item("DVAC").Total > 0 Then

                        ' Adds one extra day to concept 02 for every six vacation days, so 12 days
                        ' adds 2. Concept 02's Total then grows by the daily salary times its
                        ' whole accumulated Cap1, not only the increment, and SEPD receives the
                        ' new Cap1.
                        .Item("02").Cap1 += (.Item("DVAC").Total / 6)
                        .Item("02").Total += mTRABAJADOR.SueldoDiario * .Item("02").Cap1
                        .Item("SEPD").Total += .Item("02").Cap1

                    End If


                    ' Vacation pay is fully taxable; the concept's Total is added to PGR1 whatever
                    ' branch set it.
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
    ''' Proportional vacations at termination. A captured concept uses Cap1 days times salary, or
    ''' the Cap2 amount, or 0, and exits. Otherwise the days are prorated from the last anniversary
    ''' up to FechaBaja.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADOR1 As CLS_TRABAJADORc
        Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS

        mTRABAJADOR1 = mTRABAJADOR
        mCONCEPTOS1 = mCONCEPTOS

        Try
            With mTRABAJADOR1
                With mCONCEPTOS1
                    If .Item("20A").Capturado Then
                        If .Item("20A").Cap1 <> 0 Then
                            .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR1.SueldoDiario
                        ElseIf .Item("20A").Cap2 <> 0 Then
                            .Item("20A").Total = .Item("20A").Cap2
                        Else
                            .Item("20A").Total = 0
                        End If

                        .Item("PGR1").Total += .Item("20A").Total
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                        Exit Function
                    End If

                    Dim FECHAANIVERSARIO As DateTime
                    FECHAANIVERSARIO = fnUltimoAniversario(mTRABAJADOR1.FechaIngreso)
                    ' If the termination date falls before the computed anniversary, the previous
                    ' year's anniversary is used, so the day count stays non-negative.
                    If mTRABAJADOR1.FechaBaja < FECHAANIVERSARIO Then FECHAANIVERSARIO = DateAdd(DateInterval.Year, -1, FECHAANIVERSARIO)
                    ' The count is inclusive of both ends, hence the +1.
                    Dim diasProporcionales As Integer = DateDiff(DateInterval.Day, FECHAANIVERSARIO, mTRABAJADOR1.FechaBaja, vbSunday, FirstWeekOfYear.Jan1) + 1
                    ' Example: PrestacionVacaciones of 12 and 73 days worked give 2.4 days; with
                    ' SueldoDiario 500 that is 1200. The computed days overwrite Cap1.
                    Dim diasVacaciones = mTRABAJADOR1.PrestacionVacaciones / 365 * diasProporcionales
                    Dim Monto As Double = diasVacaciones * mTRABAJADOR1.SueldoDiario
                    Dim montoPorcentajePrima As Double = .Item("20A").Total * (mTRABAJADOR1.PrestacionPrimaVacacional / 100)

                    .Item("20A").Cap1 = diasVacaciones
                    .Item("20A").Total = Monto

                    .Item("PGR1").Total += Monto
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                End With
            End With


        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses the prima vacacional method from the global TipoPrimaVacacional parameter: P for
    ''' proportional and A for anniversary. Any other value calculates nothing.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case gPARAMS02.TipoPrimaVacacional
                Case "P"
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                Case "A"
                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
            End Select
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The exemption limit is 15 times the minimum salary per year, reduced by the EX21 amount
    ''' already accumulated in the year unless this period starts the year. The limit is never below
    ''' 0.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim EXENTO As Double
                Dim mACUMULADOANUAL As CLS_CONCEPTO
                Dim EXENTO_CALCULO As Double
                Dim _Minimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                ' When captured, the value comes from Cap1 days at 25% of the daily salary, or the
                ' Cap2 amount, or Cap3 as a percentage of the vacation totals. When not captured,
                ' it is 25% of concepts 20 and 20A, which must already be calculated.
                If .Item("21").Capturado Then
                    If .Item("21").Cap1 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * 0.25 'los dias por SueldoDiario*25%
                    ElseIf .Item("21").Cap2 Then
                        .Item("21").Total = .Item("21").Cap2
                    ElseIf .Item("21").Cap3 Then
                        .Item("21").Total = ((.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100))
                    Else
                        .Item("21").Total = 0
                    End If
                Else
                    .Item("21").Total = ((.Item("20").Total + .Item("20A").Total) * 0.25)
                End If

                If Not mCONCEPTOSANUALES Is Nothing Then

                    mACUMULADOANUAL = mCONCEPTOSANUALES.Item("EX21")

                    If mPERIODO.IsAnioInicio Then
                        EXENTO_CALCULO = _Minimo
                    Else
                        EXENTO_CALCULO = _Minimo - (mACUMULADOANUAL.AcumuladoAnual)
                    End If

                    If EXENTO_CALCULO < 0 Then EXENTO_CALCULO = 0

                    ' Example: a minimum of 200 gives a limit of 3000; with 2500 already
                    ' accumulated, 500 remains. A total of 800 then gives Exento 500 and Gravado
                    ' 300, and 300 is added to PGR1. If the remainder exceeds the total,
                    ' everything is exempt and PGR1 is unchanged.
                    If EXENTO_CALCULO > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = EXENTO_CALCULO
                        .Item("PGR1").Total += (.Item("21").Total - EXENTO_CALCULO)
                        .Item("21").Exento = EXENTO_CALCULO
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If

                ElseIf _Minimo < .Item("21").Total And .Item("21").Total > 0 Then
                    .Item("EX21").Total = _Minimo
                    .Item("PGR1").Total += (.Item("21").Total - _Minimo)
                    .Item("21").Exento = _Minimo
                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                Else
                    .Item("EX21").Total = .Item("21").Total
                    .Item("21").Exento = .Item("21").Total
                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                End If

                ' EXEN receives whatever exempt amount EX21 now holds.
                .Item("EXEN").Total += .Item("EX21").Total
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays prima vacacional only in the period that contains the worker's anniversary, using
    ''' vacation days and premium percentage looked up by worker type and years of seniority. The
    ''' exemption rules match the proportional method.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mantig As Double
                Dim disfrutofactor As Integer = 0
                Dim primaFactor As Integer = 0

                Dim _Minimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                ' FechaIngreso is used unless it is unset (DateTime.MinValue), in which case
                ' FechaAlta is the seniority date. AddYears moves a February 29 date to February
                ' 28 in non-leap years.
                Dim fecha_antiguedad As DateTime = IIf(mTRABAJADOR.FechaIngreso = DateTime.MinValue, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                ' The anniversary takes the period's year. It must fall inside the period, and the
                ' seniority date must come before the period start.
                Dim vAniversario As Date = fecha_antiguedad.AddYears(mPERIODO.FechaInicial.Year - fecha_antiguedad.Year)
                ' For a period that crosses a year boundary, an anniversary earlier than the start
                ' is retried in the end year.
                If vAniversario < mPERIODO.FechaInicial Then vAniversario = fecha_antiguedad.AddYears(mPERIODO.FechaFinal.Year - fecha_antiguedad.Year)
                If fecha_antiguedad < mPERIODO.FechaInicial And mPERIODO.FechaInicial <= vAniversario And mPERIODO.FechaFinal >= vAniversario Then

                    ' Years are counted up to two months before the period start, truncated and
                    ' incremented, so 1500 days (4.1 years) becomes antiguedad 5.
                    mantig = DateDiff(DateInterval.Day, fecha_antiguedad, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                    mantig = Decimal.Truncate(mantig)
                    mantig += 1


                    ' Single quotes in the worker type are doubled for the DataTable filter
                    ' expression. If no row matches, both factors stay 0 and the premium is 0.
                    Dim dr() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mantig & "'")
                    If dr.Length > 0 Then
                        disfrutofactor = dr(0)("dias_vacaciones")
                        primaFactor = dr(0)("porcentaje_prima")
                    End If

                    ' Example: 12 days, SueldoDiario 400 and a 25% premium give 1200.
                    .Item("21").Total = disfrutofactor * mTRABAJADOR.SueldoDiario * (primaFactor / 100)
                    If Not mCONCEPTOSANUALES Is Nothing Then
                        Dim EXENTO_ANUAL As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                        Dim EXENTO_CALCULO As Double

                        If mPERIODO.IsAnioInicio Then
                            EXENTO_CALCULO = _Minimo
                        Else
                            EXENTO_CALCULO = _Minimo - (EXENTO_ANUAL.AcumuladoAnual)
                        End If

                        If EXENTO_CALCULO < 0 Then EXENTO_CALCULO = 0

                        If EXENTO_CALCULO > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = EXENTO_CALCULO
                            .Item("PGR1").Total += (.Item("21").Total - EXENTO_CALCULO)
                            .Item("21").Exento = EXENTO_CALCULO
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If

                    ElseIf _Minimo < .Item("21").Total And .Item("21").Total > 0 Then
                        .Item("EX21").Total = _Minimo
                        .Item("PGR1").Total += (.Item("21").Total - _Minimo)
                        .Item("21").Exento = _Minimo
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If

                End If
                ' This runs even when the anniversary is outside the period, in which case EXEN
                ' receives whatever EX21 already held.
                .Item("EXEN").Total += .Item("EX21").Total
            End With


        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured prima vacacional needs both Cap1 (days) and Cap2 (percentage), for example 5 days
    ''' at 25% with SueldoDiario 400, giving 500; otherwise Cap3 is taken as the amount. When the
    ''' concept is not captured, the existing Total is kept and still added to PGR1, fully taxable.
    ''' </summary>
    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("21A").Capturado Then
                    If .Item("21A").Cap1 <> 0 AndAlso .Item("21A").Cap2 <> 0 Then
                        .Item("21A").Total = (.Item("21A").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21A").Cap2 / 100))
                    ElseIf .Item("21A").Cap3 Then
                        .Item("21A").Total = .Item("21A").Cap3
                    End If
                End If

                .Item("PGR1").Total += .Item("21A").Total
                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

End Class
