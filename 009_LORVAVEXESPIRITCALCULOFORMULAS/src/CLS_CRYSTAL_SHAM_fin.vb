' Calculates the concept amounts of a worker's final settlement as a subclass of CLS_CRYSTAL_SHAM,
' adding settlement versions of payroll formulas and the driver that runs them. Every method takes
' the same CLS_COLLECTION_CONCEPTOS keyed by concept code, and most formulas read hand-entered
' input from Capturado and Cap1 to Cap3, then write Total and, where a tax split applies, Exento
' and Gravado, often also adding the taxable part into PGR1. ProcesarCalculoFiniquito calls the
' steps in a fixed order, day counts first, then perceptions, then deductions and closing totals,
' so later formulas read concepts such as DVAC, 21, 42, 45, EX10 and EX44 that earlier ones wrote.
' Amounts are built from the worker's SueldoDiario, the global gPARAMS02 limits and the
' FechaIngreso and FechaBaja dates on CLS_FINIQUITO. Each formula here catches its own exception
' and shows it in a message box, so the driver moves on to the next step, while an exception in
' the driver itself is shown and rethrown.
Imports Minetra.Logic
Imports LORVAVEX.ESPIRIT.CALCULO.NOMINAS
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Public Class CLS_CRYSTAL_SHAM_fin : Inherits CLS_CRYSTAL_SHAM

    Private OPERACION As String

#Region "MÉTODOS DE LA CLASE "



    ''' <summary>
    ''' Splits overtime into taxable and exempt parts for concepts 10 (double), 11 (triple), 17 and
    ''' 18, and adds each taxable part to PGR1. Items 10, 17 and 18 share one exempt ceiling of five
    ''' daily UMA or minimum wages, doubled when item 10's Cap1 is 9 or more. Item 17 only gets what
    ''' EX10 left, and item 18 only what EX10 and EX17 left, so the three must be worked in this
    ''' order. Only half of each amount can be exempt, except that a worker at or under the minimum
    ''' wage has everything exempt.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                      , ByVal mPERIODO As CLS_PERIODO _
                                      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                      , ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        'Clave..........:   010.-HORAS EXTRAS()
        'Descripcion....:   Calcula Horas extras diurnas y nocturnas y obtiene su exento
        Try
            Dim mTRABAJADORh As CLS_TRABAJADORc
            With mCONCEPTOS
                mTRABAJADORh = mTRABAJADOR
                'dobles
                .Item("10").Total = 0
                'Triples
                .Item("11").Total = 0
                ' EX10 is cleared on each call because items 17 and 18 subtract it from their
                ' ceilings. When item 10 is not captured it stays zero, and item 17 can use its
                ' whole ceiling. EX17 and EX18 are only written inside their own captured
                ' branches.
                .Item("EX10").Total = 0
                ' The factor comes from item 10's Cap1 alone and also scales the ceilings of items
                ' 17 and 18. Cap1 of 8 gives 1 and Cap1 of 9 or more gives 2, so with a daily UMA
                ' of 100 the ceiling rises from 500 to 1000. IIf evaluates both branches and
                ' returns an Object that is converted to Integer.
                Dim mFactorCalculoHorasExtras As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)
                ' Recomputed before each of items 10, 17 and 18 from that item's own Exento_UMA
                ' flag, so each item can use a different base while still subtracting the
                ' exemptions already granted to the items before it.
                Dim mTopeExentoHorasExtras As Double
                ' When item 10 is not captured, its Total and EX10 stay at zero from the reset
                ' above. Cap1 counts hours, each priced at two eighths of the daily wage, and Cap2
                ' is an amount taken as is. If Cap1 and Cap2 are both non-zero, or both zero,
                ' neither rule applies and Total stays zero. Example: SueldoDiario 400 and Cap1 4
                ' give 400 / 8 * 2 * 4 = 400.
                If .Item("10").Capturado Then

                    'CALCULAR CANTIDAD dobles
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        '8 Horas x semana
                        .Item("10").Total = mTRABAJADORh.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    End If
                    'CALCULAR CANTIDAD
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If
                    'Calculamos el Exento
                    mTopeExentoHorasExtras = (IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, _
                                             gPARAMS02.SalarioMinimoDf))

                    'multiplicamos el Valor de la UMA*5
                    mTopeExentoHorasExtras *= 5 * mFactorCalculoHorasExtras

                    'Verificamos si el Sueldo del Trabajador, es menor o igual al Salario Minimo
                    If mTRABAJADORh.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        ' A daily wage at or below the minimum wage makes the whole amount exempt,
                        ' skips the ceiling and adds nothing to PGR1.
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        'Verificamos si la mitad de las horas extras es menor o igual que el Tope del Exento
                        If .Item("10").Total / 2 <= mTopeExentoHorasExtras Then
                            'Si es asi se Pagan todas las Horas extras EXentas
                            .Item("EX10").Total = .Item("10").Total / 2
                            ' Half of the amount fits under the ceiling, so that half is exempt
                            ' and the other half is taxable and goes to PGR1. Example: Total 400
                            ' and ceiling 500 give 200 exempt and 200 taxable.
                            .Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                        Else
                            ' Half the amount exceeds the ceiling, so the exemption is the full
                            ' ceiling and the rest is taxable. Example: Total 1200 and ceiling 500
                            ' give 500 exempt, and 700 is added to PGR1 and set as Gravado.
                            .Item("EX10").Total = mTopeExentoHorasExtras
                            .Item("PGR1").Total += (.Item("10").Total - mTopeExentoHorasExtras)
                            .Item("10").Exento = mTopeExentoHorasExtras
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If

                'valida triple
                If .Item("11").Capturado Then
                    'CALCULAR CANTIDAD triples
                    .Item("11").Total = mTRABAJADORh.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    ' Triple hours are priced at three eighths of the daily wage per unit of Cap1
                    ' and are fully taxable. Cap2 is not read for item 11, and the low-wage rule
                    ' does not apply to it.
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If


                'incisos d / e / f
                If .Item("17").Capturado Then

                    'CALCULAR CANTIDAD dobles
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        '8 Horas x semana
                        .Item("17").Total = mTRABAJADORh.SueldoDiario * 2 * .Item("17").Cap1
                    End If
                    'CALCULAR CANTIDAD
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        ' For items 17 and 18, Cap1 multiplies the full daily wage rather than an
                        ' eighth of it, so each unit of Cap1 is priced at two daily wages. Cap2 is
                        ' again an amount taken as is. Example: SueldoDiario 300 and Cap1 2 give
                        ' 300 * 2 * 2 = 1200.
                        .Item("17").Total = .Item("17").Cap2
                    End If
                    'Calculamos el Exento
                    mTopeExentoHorasExtras = (IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, _
                                             gPARAMS02.SalarioMinimoDf))

                    'multiplicamos el Valor de la UMA*5
                    mTopeExentoHorasExtras *= 5 * mFactorCalculoHorasExtras

                    'Verificamos si el Sueldo del Trabajador, es menor o igual al Salario Minimo
                    If mTRABAJADORh.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        ' Same low-wage rule as item 10: everything is exempt, nothing reaches
                        ' PGR1 and EX10 is not consulted.
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        'Verificamos si la mitad de las horas extras es menor o igual que el Tope del Exento
                        If .Item("17").Total / 2 + .Item("EX10").Total <= mTopeExentoHorasExtras Then
                            'Si es asi se Pagan todas las Horas extras EXentas
                            .Item("EX17").Total = .Item("17").Total / 2
                            ' The test adds EX10 to half of item 17, so only the room item 10 left
                            ' under the ceiling counts. If half of item 17 fits in that room,
                            ' exactly that half is exempt, as for item 10.
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                        Else
                            ' Item 17 gets only the ceiling minus EX10. Example: ceiling 500, EX10
                            ' 300 and Total 600 give 300 + 300, which exceeds 500, so EX17 and
                            ' Exento are 200 and 400 goes to PGR1 and Gravado. If EX10 already
                            ' equals the ceiling, item 17 gets no exemption.
                            .Item("EX17").Total = mTopeExentoHorasExtras - .Item("EX10").Total
                            .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = mTopeExentoHorasExtras - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If

                'incisos g / h / i
                If .Item("18").Capturado Then

                    'CALCULAR CANTIDAD dobles
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        '8 Horas x semana
                        .Item("18").Total = mTRABAJADORh.SueldoDiario * 2 * .Item("18").Cap1
                    End If
                    'CALCULAR CANTIDAD
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        ' Item 18 is priced like item 17: two daily wages per unit of Cap1, or
                        ' Cap2 as an amount when Cap1 is zero.
                        .Item("18").Total = .Item("18").Cap2
                    End If
                    'Calculamos el Exento
                    mTopeExentoHorasExtras = (IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, _
                                             gPARAMS02.SalarioMinimoDf))

                    'multiplicamos el Valor de la UMA*5
                    mTopeExentoHorasExtras *= 5 * mFactorCalculoHorasExtras

                    'Verificamos si el Sueldo del Trabajador, es menor o igual al Salario Minimo
                    If mTRABAJADORh.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        ' Low-wage rule as above; EX10 and EX17 are ignored on this path.
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        'Verificamos si la mitad de las horas extras es menor o igual que el Tope del Exento
                        If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= mTopeExentoHorasExtras Then
                            'Si es asi se Pagan todas las Horas extras EXentas
                            .Item("EX18").Total = .Item("18").Total / 2
                            ' The test counts both EX10 and EX17 against the ceiling, so item 18
                            ' is last in line for the shared exemption.
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                        Else
                            ' Item 18 is exempt only up to what EX10 and EX17 leave. Example:
                            ' ceiling 1000, EX10 400, EX17 300 and Total 800 give half of 800 plus
                            ' 700, which is 1100 and over 1000. Exento is therefore 300, and 500
                            ' is added to PGR1.
                            .Item("EX18").Total = mTopeExentoHorasExtras - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = mTopeExentoHorasExtras - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Prices concept 19 as SueldoDiario times gPARAMS02.PrimaDominical times the count in Cap2, or
    ''' in Cap1 when Cap2 is zero. The result is split so that at most one daily UMA or minimum wage
    ''' per counted unit is exempt, and any excess is added to PGR1. Only the Cap1 path applies the
    ''' exclusions by worker type, department, position and rest day.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                          , ByVal mPERIODO As CLS_PERIODO _
                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Clave..........:   019.- PRIMA DOMINICAL_()
        Try
            Dim mTRABAJADORh As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                ' With both counts zero and nothing captured, the method leaves every field of 19
                ' unchanged. If Capturado is set but both counts are zero, neither branch below
                ' runs and 19 also keeps its previous values.
                If .Item("19").Cap1 = 0 And .Item("19").Cap2 = 0 And Not .Item("19").Capturado Then GoTo SALIR

                'CALCULAR TOTAL Cotizable
                '************************************************************************************************************************************
                If .Item("19").Cap2 <> 0 Then
                    ' Example: Cap2 2, SueldoDiario 300 and PrimaDominical 0.25 give 150. The
                    ' exempt limit is 2 times the daily base, so with a base of 100 the limit is
                    ' 200 and all 150 is exempt.
                    .Item("19").Total = (.Item("19").Cap2 * mTRABAJADORh.SueldoDiario) * gPARAMS02.PrimaDominical

                    'Vamos a calcular su Exento
                    Dim ExentoPrimaDominical As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, _
                                           gPARAMS02.SalarioMinimoDf)
                    'Verificamos si el Gravado, es mayor al UMA diaria
                    If .Item("19").Total > (ExentoPrimaDominical * .Item("19").Cap2) Then
                        ' Over the limit, the exemption is one daily base per unit of Cap2 and the
                        ' excess is added to PGR1. Example: Total 450 and limit 200 leave 250
                        ' taxable.
                        .Item("EX19").Total = (ExentoPrimaDominical * .Item("19").Cap2)
                        .Item("PGR1").Total += (.Item("19").Total - (ExentoPrimaDominical * .Item("19").Cap2))
                        .Item("19").Exento = (ExentoPrimaDominical * .Item("19").Cap2)
                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                    Else
                        ' At or under the limit the whole premium is exempt and PGR1 is not
                        ' touched.
                        .Item("EX19").Total = .Item("19").Total
                        .Item("19").Exento = .Item("19").Total
                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                    End If
                ' The Cap1 path applies the exclusions below, while a non-zero Cap2 skips them, so
                ' a Cap2 entry is paid even to a worker who would be excluded.
                ElseIf .Item("19").Cap1 <> 0 Then

                    ' InStr performs a substring test, so the parameter holds its keys in one
                    ' string and a match anywhere counts; with a list such as SA,EV, a worker type
                    ' A also matches inside SA. An excluded worker gets Capturado cleared and the
                    ' method returns at once, leaving Total, EX19 and PGR1 as they were.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADORh.TipoTrabajador.Trim) <> 0 Then
                        .Item("19").Capturado = False
                        Exit Function
                    End If

                    ' Department keys use the same substring test against
                    ' NoPagaPrimaDominicalDepto, with the same early return.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADORh.ClaveDepartamento.Trim) <> 0 Then
                        .Item("19").Capturado = False
                        Exit Function
                    End If

                    ' Position keys are tested the same way against NoPagaPrimaDominicalPuesto.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADORh.ClavePuesto.Trim) <> 0 Then
                        .Item("19").Capturado = False
                        Exit Function
                    End If

                    ' A worker whose first or second rest day, after Trim, is the literal DOMINGO
                    ' is excluded the same way.
                    If mTRABAJADORh.Descanso1.Trim = "DOMINGO" Or mTRABAJADORh.Descanso2.Trim = "DOMINGO" Then
                        .Item("19").Capturado = False
                        Exit Function
                    End If

                    ' Same pricing and limit as the Cap2 path, with Cap1 as the count. Example:
                    ' Cap1 3, SueldoDiario 500 and PrimaDominical 0.25 give 375; with a base of
                    ' 100 the limit is 300, so 300 is exempt and 75 is added to PGR1.
                    .Item("19").Total = (.Item("19").Cap1 * mTRABAJADORh.SueldoDiario) * gPARAMS02.PrimaDominical

                    'Vamos a calcular su Exento
                    Dim ExentoPrimaDominical As Double = IIf(.Item("19").Exento_UMA, _
                                                             gPARAMS02.UMA_Diario, _
                                                             gPARAMS02.SalarioMinimoDf)
                    'Verificamos si el Gravado, es mayor al UMA diaria
                    If .Item("19").Total > (ExentoPrimaDominical * .Item("19").Cap1) Then
                        .Item("EX19").Total = (ExentoPrimaDominical * .Item("19").Cap1)
                        .Item("PGR1").Total += (.Item("19").Total - (ExentoPrimaDominical * .Item("19").Cap1))
                        .Item("19").Exento = (ExentoPrimaDominical * .Item("19").Cap1)
                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                    Else
                        .Item("EX19").Total = .Item("19").Total
                        .Item("19").Exento = .Item("19").Total
                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                    End If
                End If
                '************************************************************************************************************************************
            End With
SALIR:
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept 20A in one of three ways: captured days or amount; days earned since the
    ''' last anniversary; or, for ClaveFiniquito F09, a day count looked up by whole years of
    ''' service. It then writes the day count to DVAC. When concept 21 has no Cap1, no Cap3 and is
    ''' not captured, it also copies the count into 21's Cap1 and marks 21 captured, which steers
    ''' p_21_PRIMA_VACACIONAL_FIN_ later in the run.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                               , ByVal mPERIODO As CLS_PERIODO _
                                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                               , ByVal mFINIQUITO As CLS_FINIQUITO)
        'Clave..........:   20A.-Vacaciones a Proporcion
        'Capturar el total de VACACIONES Gravado si se desconece el Salario diario del Trabajador

        Dim mTRABAJADORh As CLS_TRABAJADORc = mTRABAJADOR
        With mCONCEPTOS
            Try
                If .Item("20A").Capturado Then
                    If .Item("20A").Cap1 <> 0 Then
                        ' Cap1 counts days at SueldoDiario; when Cap1 is zero, Cap2 is the amount.
                        ' Either way the whole amount is taxable and added to PGR1. Example: Cap1
                        ' 6 at 450 gives 2700.
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADORh.SueldoDiario
                    Else
                        .Item("20A").Total = .Item("20A").Cap2
                    End If

                    .Item("PGR1").Total += .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                ElseIf mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    ' Concept 21's Cap1 and Capturado are cleared so that the copy at the end of
                    ' the method refills them from this calculation; a Cap3 already on 21 still
                    ' blocks that copy.
                    mCONCEPTOS.Item("21").Cap1 = 0
                    mCONCEPTOS.Item("21").Capturado = False

                    Dim DVIG As Double = 0
                    'Variale 1/365=Cap1
                    Dim rAntiguedad As Integer = 0
                    Dim CantProyectada As Double = DVIG
                    Dim mProporcion As Double
                    Dim mFechaAniversario As DateTime
                    'Obtener la última fecha de Antigüedad

                    mFechaAniversario = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                    ' If the leaving date is earlier than the anniversary returned by
                    ' fnUltimoAniversario, the anniversary one year before is used. The day count
                    ' then starts from a date that is not after the leaving date, as long as the
                    ' two are less than a year apart.
                    If mFINIQUITO.FechaBaja < mFechaAniversario Then
                        mFechaAniversario = DateAdd(DateInterval.Year, -1, mFechaAniversario)
                    End If
                    ' Days are counted inclusively, so leaving on the anniversary itself counts 1
                    ' day and leaving 72 days later counts 73.
                    rAntiguedad = DateDiff(DateInterval.Day, mFechaAniversario, mFINIQUITO.FechaBaja) + 1
                    mProporcion = mTRABAJADORh.PrestacionVacaciones / 365
                    ' Example: PrestacionVacaciones 12 and 73 days give 12 / 365 * 73 = 2.4 days;
                    ' at SueldoDiario 500 that is 1200. The count keeps its fraction because
                    ' CantProyectada is a Double.
                    CantProyectada += (mProporcion * rAntiguedad)

                    Dim mImportePropV As Double = CantProyectada * mTRABAJADORh.SueldoDiario
                    Dim mExentoPropV As Double = (.Item("20A").Total * (mTRABAJADORh.PrestacionPrimaVacacional / 100))

                    ' The fractional day count goes to Cap1 and from there to DVAC and concept 21
                    ' below. The amount is fully taxable and added to PGR1.
                    .Item("20A").Cap1 = CantProyectada
                    .Item("20A").Total = mImportePropV
                    .Item("PGR1").Total += mImportePropV
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    ' For F09, concept 21 is cleared the same way before the table lookup.
                    mCONCEPTOS.Item("21").Cap1 = 0
                    mCONCEPTOS.Item("21").Capturado = False

                    Dim rNoAños As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    ' rNoAños is an Integer and the division keeps only whole years, so Truncate
                    ' sees a whole number. 547 days and 548 days both store 1.
                    rNoAños \= 365
                    rNoAños = Decimal.Truncate(rNoAños)
                    ' A stay of fewer than 365 inclusive days divides to 0 years and is counted as
                    ' 1 year for the lookup; for example, 200 days gives 0, which is stored as 1.
                    rNoAños = IIf(rNoAños <= 0, 1, rNoAños)

                    Dim mProporcion As Double = 0
                    ' The table row for these whole years supplies VACACIONES_DIF, used as the day
                    ' count instead of the proportional rule. Only the first row is read. A null
                    ' value gives 0 days, and a Nothing table leaves the count at 0. A table with
                    ' no rows raises an error that the Catch shows.
                    Dim rTabla As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", rNoAños)
                    If rTabla IsNot Nothing Then
                        Dim rRow As DataRow = rTabla.Rows(0)
                        mProporcion = IIf(Not IsDBNull(rRow("VACACIONES_DIF")), rRow("VACACIONES_DIF"), 0)
                    End If

                    ' On the F09 path the amount is taxable but, unlike the other two paths, is
                    ' not added to PGR1 here. Example: 9 table days at SueldoDiario 400 give 3600.
                    .Item("20A").Cap1 = mProporcion
                    .Item("20A").Total = mProporcion * mTRABAJADORh.SueldoDiario
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                End If
                ' DVAC takes the day count, not the amount. When 20A was captured through Cap2,
                ' Cap1 is zero, and so is DVAC.
                mCONCEPTOS.Item("DVAC").Total = .Item("20A").Cap1
                ' The copy into concept 21 happens only when 21 has neither a Cap3 nor a Cap1 and
                ' is not captured, so a value entered by hand on 21 wins over this calculation.
                ' Because both halves test Capturado, the condition reduces to Cap3 = 0, Cap1 = 0
                ' and not captured.
                If (mCONCEPTOS.Item("21").Cap3 = 0 And mCONCEPTOS.Item("21").Capturado = False) _
                    AndAlso (mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False) Then
                    mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                    mCONCEPTOS.Item("21").Capturado = True
                End If
            Catch ex As Exception
                MessageBox.Show("p_20A_VacacionesProporcion : " + ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Pays concept 20B as days times SueldoDiario, all of it in Gravado. The days come from Cap1
    ''' when the concept is captured, or from the worker's row in gdtVACACIONESSALDOS when the
    ''' settlement's PagaVac is SI. Otherwise the days stay zero, so the Total is zero. Nothing is
    ''' added to PGR1 here.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                     , ByVal mPERIODO As CLS_PERIODO _
                                     , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                     , ByVal mFINIQUITO As CLS_FINIQUITO)
        'Clave..........:   20B.-Vacaciones a Saldo
        'Capturar el total de VACACIONES Gravado si se desconece el Salario diario del Trabajador
        Try
            With mCONCEPTOS
                Dim mTRABAJADORh As CLS_TRABAJADORc = mTRABAJADOR
                Dim mFINIQUITOh As CLS_FINIQUITO = mFINIQUITO
                Dim mTABLAv As DataRow()
                ' These are Integers, so a fractional balance, entitlement or duration is stored
                ' as a whole number.
                Dim DVIG As Integer = 0, rPrestacion As Integer = 0, rDuracion As Integer = 0
                If .Item("20B").Capturado Then
                    ' When the concept is captured, only Cap1 is kept: Cap2 and Cap3 are
                    ' overwritten with zero below because rPrestacion and rDuracion keep their
                    ' starting value.
                    DVIG = .Item("20B").Cap1
                Else

                    'Obtener la tabla de Detalle de Vacaciones
                    If mFINIQUITOh.PagaVac = "SI" Then
                        ' The filter compares CLAVE_TRABAJADOR with the settlement's worker key,
                        ' and only the first matching row is used. With no match, all three values
                        ' stay zero.
                        mTABLAv = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & mFINIQUITOh.ClaveTrabajador & "'")
                        If mTABLAv.Length > 0 Then
                            DVIG = mTABLAv(0).Item("SALDO")
                            rPrestacion = mTABLAv(0).Item("PRESTACION")
                            rDuracion = mTABLAv(0).Item("DURACION")

                            .Item("20B").Cap1 = DVIG
                            .Item("20B").Cap2 = rPrestacion
                            .Item("20B").Cap3 = rDuracion
                        End If
                    End If
                End If
                ' Written again on every path so that Cap1 to Cap3 match the values used for the
                ' amount. Example: a balance of 4 days at SueldoDiario 350 gives 1400, all in
                ' Gravado.
                .Item("20B").Cap1 = DVIG
                .Item("20B").Cap2 = rPrestacion
                .Item("20B").Cap3 = rDuracion
                .Item("20B").Total = (DVIG * mTRABAJADORh.SueldoDiario)
                .Item("20B").Exento = Nothing
                .Item("20B").Gravado = .Item("20B").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Picks between the captured and the proportional routines for concept 21 by the Capturado
    ''' flag or a non-zero Cap3. p_20A_VacacionesProporcion runs earlier in ProcesarCalculoFiniquito
    ''' and marks 21 captured when it copies the vacation days into Cap1, so after that copy the
    ''' captured routine is the one used.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                               , ByVal mPERIODO As CLS_PERIODO _
                                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                               , ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        'Clave..........:   021.- PRIMA_VACACIONAL_()
        'obtener el 25% sobre el total de Vacaciones
        Try
            With mCONCEPTOS

                If .Item("21").Capturado Or .Item("21").Cap3 <> 0 Then
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 30 and splits it into exempt and taxable parts. A captured value is an
    ''' amount in Cap1 or Cap2. Otherwise the amount is PrestacionAguinaldo / 365 days for each day
    ''' from the start of the leaving year (or the hire date, if later) to the leaving date, minus
    ''' absences of types F, P, X and S; for F09 it is a day count looked up by whole years. The
    ''' exempt limit is 30 daily UMA or minimum wages, less what EX30 has already exempted this
    ''' year. Nothing is added to PGR1 here.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                             , ByVal mPERIODO As CLS_PERIODO _
                                             , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                             , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                             , ByVal mFINIQUITO As CLS_FINIQUITO)

        'Clave..........:   30.-Aguinaldo AGUINALDO
        Dim mTRABAJADORh As CLS_TRABAJADORc
        With mCONCEPTOS
            Try
                mTRABAJADORh = mTRABAJADOR
                Dim DiasPROY As Integer = 0
                'Obtenemos el Gravado
                If .Item("30").Capturado Then
                    ' Unlike in 20A and 32, a captured Cap1 here is an amount, not a count of
                    ' days. Cap2 is used only when Cap1 is zero, and both zero give a Total of
                    ' zero.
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

                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        '******************************************************************
                        'Vamos a buscar la fecha del primero de enero del Año Actual
                        Dim AguinaldoFechaInicio As DateTime
                        ' The year comes from FechaBaja. Day and month are both 1, so the parsed
                        ' date does not depend on the order the culture uses.
                        AguinaldoFechaInicio = CDate(("01/01/" & mFINIQUITO.FechaBaja.Year.ToString))

                        'Validamos si la Fecha de ingreso es mayor que el primer dia de enero, 
                        If mFINIQUITO.FechaIngreso >= AguinaldoFechaInicio Then
                            ' A worker hired during the leaving year counts from the hire date
                            ' instead of the first of January.
                            AguinaldoFechaInicio = mFINIQUITO.FechaIngreso
                        End If


                        '****************************************************************************************
                        '1.- Considerar el Aguinaldo sobre el total de Dias, Descontando las faltas injustificadas
                        Dim rFaltas As Integer
                        ' When GetAusentismos returns Nothing, rFaltas stays 0 and no days are
                        ' removed.
                        Dim mTDAUSENTISMOS As DataTable = mTRABAJADORh.GetAusentismos()
                        If mTDAUSENTISMOS IsNot Nothing Then
                            ' DataTable expressions take dates between # signs, and Format builds
                            ' them in month/day/year order. Both ends of the range are inclusive,
                            ' and every matching row removes one day, so two rows on the same date
                            ' remove two days.
                            Dim mSelect As String = "(fecha_ausentismo>=#" & Format(AguinaldoFechaInicio, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                            rFaltas = mTDAUSENTISMOS.Select(mSelect).Length
                        End If
                        ' Inclusive day count minus absences. Example: 100 days with 4 absences
                        ' leaves 96; with PrestacionAguinaldo 15 that is 15 / 365 * 96, about 3.95
                        ' days, and at SueldoDiario 400 about 1578.08.
                        Dim rDias As Integer = DateDiff(DateInterval.Day, AguinaldoFechaInicio, mFINIQUITO.FechaBaja) + 1
                        rDias = rDias - rFaltas

                        Dim mFactorDias As Double = mTRABAJADORh.PrestacionAguinaldo / 365
                        DiasPROY = rDias
                        Dim mImporteAguinaldo As Double = mFactorDias * DiasPROY * mTRABAJADORh.SueldoDiario
                        .Item("30").Cap1 = mFactorDias * DiasPROY
                        .Item("30").Total = mImporteAguinaldo
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        Dim NO_AÑOS As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        ' Whole years as in p_20A: 548 inclusive days is 1 year.
                        NO_AÑOS \= 365
                        NO_AÑOS = Decimal.Truncate(NO_AÑOS)
                        ' Same rule as in p_20A: fewer than 365 inclusive days count as 1 year for
                        ' the lookup.
                        NO_AÑOS = IIf(CInt(NO_AÑOS) <= 0, 1, NO_AÑOS)

                        Dim rFDiferentes As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", NO_AÑOS)
                        Dim FactorAguinaldo As Integer = 0

                        If rFDiferentes IsNot Nothing Then
                            Dim rFila As DataRow = rFDiferentes.Rows(0)
                            ' AGUINALDO_DIF is stored in an Integer, so a fractional table value
                            ' becomes a whole number. A null gives 0 days, and a Nothing table
                            ' leaves the factor at 0.
                            FactorAguinaldo = IIf(Not IsDBNull(rFila("AGUINALDO_DIF")), rFila("AGUINALDO_DIF"), 0)
                        End If

                        DiasPROY = FactorAguinaldo

                        .Item("30").Cap1 = DiasPROY
                        .Item("30").Total = (DiasPROY * mTRABAJADORh.SueldoDiario)
                    End If
                End If

                'Obtenemos su Importe Exento
                Dim mExentoAguinaldo As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, _
                                                    gPARAMS02.SalarioMinimoDf * 30)
                'Descontamos el exento acumulado
                mExentoAguinaldo -= mANUALES.Item("EX30").AcumuladoAnual
                ' The year's exemption is spent only once: EX30 accumulated earlier in the year
                ' reduces it, and it never goes below zero. Example: with a daily UMA of 100 the
                ' limit is 3000, and 1000 already exempt leaves 2000.
                mExentoAguinaldo = IIf(mExentoAguinaldo < 0, 0, mExentoAguinaldo)

                ' Over the remaining limit, only the limit is exempt. Example: Total 2500 with
                ' 2000 remaining gives 2000 exempt and 500 taxable.
                If .Item("30").Total > mExentoAguinaldo And mExentoAguinaldo > 0 Then
                    .Item("EX30").Total = mExentoAguinaldo
                    .Item("30").Exento = mExentoAguinaldo
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento

                ' At or below the limit the whole bonus is exempt.
                ElseIf .Item("30").Total <= mExentoAguinaldo And mExentoAguinaldo > 0 Then
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento

                ElseIf mExentoAguinaldo = 0 Then
                    ' With the limit used up, nothing is exempt and the whole amount is taxable. A
                    ' negative Total with a positive limit falls into the middle branch and
                    ' becomes fully exempt.
                    .Item("EX30").Total = 0
                    .Item("30").Exento = 0
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            Catch ex As Exception
                MessageBox.Show("p_30_AguinaldoProporcion : " + ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Sets the amount for concept 32 but writes no Exento or Gravado; ProcesarCalculoFiniquito
    ''' calls c_EXENTOS_INDEMNIZACION_ after the concepts 32 to 33. For ClaveFiniquito F05, captured
    ''' values are not used as the result, and the daily rate is read from Cap3 instead of
    ''' SueldoDiario.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                       , ByVal mPERIODO As CLS_PERIODO _
                                       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                       , ByVal mFINIQUITO As CLS_FINIQUITO)
        'Clave..........:   32.-INDEMNIZACION
        Try
            With mCONCEPTOS("32")

                '********************************************************
                ''Obtenemos el Gravado Proporcional
                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    ' Cap1 counts days at SueldoDiario. Cap2 and then Cap3 are amounts, each taken
                    ' only when the earlier ones are zero, and all three zero give zero.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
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
                    If mFINIQUITO.ClaveFiniquito <> "F05" Then
                        ' The settlement fields are tried in a fixed order and the first non-zero
                        ' one wins: AntiguedadMonto as an amount, IndemnizacionMeses at 30 days a
                        ' month, then IndeminizacionDias and AntiguedadDias as days. If all four
                        ' are zero, 32 keeps its previous Cap1 and Total. Example:
                        ' IndemnizacionMeses 3 gives Cap1 90 and, at SueldoDiario 500, a Total of
                        ' 45000.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' Cap1 holds the amount converted back to days at the daily wage.
                            ' Example: 30000 at 500 gives 60 days.
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto

                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario

                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario

                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario

                        End If
                    Else

                        ' For F05 the same order applies, but Cap3 supplies the daily rate, so
                        ' Cap3 must hold the rate before this runs. Example: IndeminizacionDias 20
                        ' with Cap3 350 gives 7000.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                            .Total = mFINIQUITO.AntiguedadMonto

                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = (mFINIQUITO.IndemnizacionMeses * 30) * .Cap3

                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * .Cap3

                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * .Cap3

                        End If

                    End If

                End If

                '********************************************************
            End With
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 32A as fully taxable, with Exento zero and Total copied to Gravado, and
    ''' adds nothing to PGR1. The years come from Cap1 when the concept is captured, with Cap2 as
    ''' the amount, or otherwise from AntiguedadDias / 365. When the settlement is F03 or the
    ''' worker's Antiguedad is 15 or more, Cap1 and Total are recomputed from those years whether or
    ''' not the concept was captured.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                    , ByVal mPERIODO As CLS_PERIODO _
                                                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                    , ByVal mFINIQUITO As CLS_FINIQUITO)
        'Clave..........:   32A.-INDEMNIZACION 20 DIAS POR AÑO()
        Try
            Dim mFactorCalculo As Double = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mFraccionAños As Double
            If mCONCEPTOS.Item("32A").Capturado Then
                mFraccionAños = mCONCEPTOS.Item("32A").Cap1
                mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
            Else
                mFraccionAños = mFINIQUITO.AntiguedadDias / 365
                ' A fraction of 0.49 or more rounds the years up; a smaller fraction keeps the
                ' exact fractional years rather than truncating them. Example: 2010 days are 5.507
                ' years and become 6, while 1990 days are 5.452 and stay 5.452.
                If (mFraccionAños - (Decimal.Truncate(mFraccionAños))) >= 0.49 Then
                    mFraccionAños = Decimal.Truncate(mFraccionAños) + 1
                Else
                    mFraccionAños = (mFINIQUITO.AntiguedadDias) / 365
                End If
            End If

            ' With zero or negative years nothing is recomputed, so a captured Cap2 or the
            ' previous Total stands. Both blocks below can run, and when both apply they write the
            ' same values.
            If mFraccionAños > 0 Then
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    mCONCEPTOS.Item("32A").Cap1 = mFraccionAños * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If


                If (mTRABAJADOR.Antiguedad >= 15) Then
                    mCONCEPTOS.Item("32A").Cap1 = mFraccionAños * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If

            End If
            ' Exento and Gravado are set even when neither recomputation ran, so a captured Cap2
            ' is also treated as fully taxable.
            mCONCEPTOS.Item("32A").Exento = 0
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " + ex.Message)
        End Try
    End Function


    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                             , ByVal mPERIODO As CLS_PERIODO _
                                             , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Clave..........:   32B.-GRATIFICACION POR RETIRO()
        Try
            With mCONCEPTOS
                If .Item("32B").Capturado Then .Item("32B").Total = .Item("32B").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 33 on a daily base capped at twice the daily UMA or minimum wage, chosen by
    ''' AplicaUma. When the concept is captured, Cap1 counts days at that base and Cap2 is an
    ''' amount. Otherwise, for settlement F03 or an Antiguedad of 15 or more, the amount is base
    ''' times PrimaAntiguedad times years rounded at a 0.49 threshold. No exempt split is written
    ''' here.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                           , ByVal mPERIODO As CLS_PERIODO _
                                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                           , ByVal mFINIQUITO As CLS_FINIQUITO) As Object
        'Clave..........:   33.-PRIMA DE ANTIGUEDAD()
        Try
            Dim mFactor As Double = 0
            mFactor = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            With mCONCEPTOS
                '********************************************************
                'Obtenemos el Gravado Proporcional
                If .Item("33").Capturado Then
                    If .Item("33").Cap1 <> 0 Then
                        ' The base is the lower of SueldoDiario and twice the factor. Example: a
                        ' factor of 100 and SueldoDiario 350 give a base of 200, so Cap1 10 pays
                        ' 2000.
                        If mTRABAJADOR.SueldoDiario > (mFactor * 2) Then
                            .Item("33").Total = (.Item("33").Cap1 * (mFactor * 2))
                        Else
                            .Item("33").Total = (.Item("33").Cap1 * mTRABAJADOR.SueldoDiario)
                        End If
                    Else
                        If .Item("33").Cap2 <> 0 Then
                            .Item("33").Total = .Item("33").Cap2
                        Else
                            .Item("33").Total = 0
                        End If
                    End If

                Else
                    ' If neither the F03 test nor the Antiguedad test holds, 33 keeps its previous
                    ' Cap1 and Total.
                    Dim mAntig As Double
                    If mFINIQUITO.ClaveFiniquito = "F03" Then

                        mAntig = mFINIQUITO.Antiguedad
                        ' Years round up at a fraction of 0.49 or more and are truncated
                        ' otherwise, unlike p_32A, which keeps the fraction. Example: 7.49 becomes
                        ' 8 and 7.48 becomes 7.
                        If (mAntig - (Decimal.Truncate(mAntig))) >= 0.49 Then
                            mAntig = Decimal.Truncate(mAntig) + 1
                        Else
                            mAntig = Decimal.Truncate(mAntig)
                        End If

                        If mTRABAJADOR.SueldoDiario > (mFactor * 2) Then
                            .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            ' Example: base 200, PrimaAntiguedad 12 and 8 rounded years give 200 *
                            ' 12 * 8 = 19200. Cap1 stores PrimaAntiguedad, not a total of days.
                            .Item("33").Total = ((mFactor * 2) * mFINIQUITO.PrimaAntiguedad) * mAntig
                        Else
                            .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * mAntig
                        End If
                    End If

                    ' The 15-year test uses the worker's Antiguedad, while the amount uses the
                    ' settlement's Antiguedad. For F03 with 15 or more years, both blocks run and
                    ' write the same values.
                    If (mTRABAJADOR.Antiguedad >= 15) Then

                        mAntig = mFINIQUITO.Antiguedad
                        If (mAntig - (Decimal.Truncate(mAntig))) >= 0.49 Then
                            mAntig = Decimal.Truncate(mAntig) + 1
                        Else
                            mAntig = Decimal.Truncate(mAntig)
                        End If

                        If mTRABAJADOR.SueldoDiario > (mFactor * 2) Then
                            .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Item("33").Total = ((mFactor * 2) * mFINIQUITO.PrimaAntiguedad) * mAntig
                        Else
                            .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * mAntig
                        End If

                    End If
                End If
                '********************************************************
            End With
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 40B to Cap1 when captured and otherwise keeps the Total already on the concept, then
    ''' counts it as fully taxable in PGR1. The Total is added on every call, so a second call in
    ''' the same run would add 40B to PGR1 again.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                    , ByVal mPERIODO As CLS_PERIODO _
                                                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                    , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                    , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                    , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Clave..........:   40B.- PREMIO_PUNTUALIDAD
        'Descripcion....:   obten el total del premio de puntualidad
        Try
            With mCONCEPTOS
                '********************************************************
                ''Obtenemos el Gravado Proporcional
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                End If
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " + ex.Message)
        End Try
    End Function

    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                  , ByVal mPERIODO As CLS_PERIODO _
                                                  , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                  , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                  , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                  , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Clave..........:   41A.- PREMIO_ASISTENCIA
        'Descripcion....:   obten el total del premio de asistencia
        Try
            With mCONCEPTOS
                '********************************************************
                ''Obtenemos el Gravado Proporcional
                If .Item("41A").Capturado Then
                    ' Cap2 wins over Cap1 here, the reverse of most concepts in this class. The
                    ' result is also copied to 53E, and PGR1 receives 41A's Total whether it was
                    ' captured or set earlier.
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                    .Item("53E").Total = .Item("41A").Total
                End If
                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " + ex.Message)
        End Try
    End Function

    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                    , ByVal mPERIODO As CLS_PERIODO _
                                                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                    , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                    , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                    , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Clave..........:   41C.- PREMIO_ASISTENCIA
        'Descripcion....:   obten el total del premio de asistencia en dias de sueldo
        Try
            With mCONCEPTOS
                Dim mTRABAJADORh As CLS_TRABAJADORc = mTRABAJADOR
                '********************************************************
                ''Obtenemos el Gravado Proporcional
                If .Item("41C").Capturado Then
                    ' Cap1 counts days at the daily wage. The amount is added to 40B as fully
                    ' taxable.
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADORh.SueldoDiario
                    .Item("40B").Total = .Item("40B").Total + .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If
                ' PGR1 gets 41C here. p_40B_PREMIO_PUNTUALIDAD_A_FIN_ has already added 40B to
                ' PGR1 earlier in ProcesarCalculoFiniquito, so the increase to 40B above is not
                ' counted in PGR1 a second time.
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays out concept 44 as fully exempt and sets EX44 to that exempt amount. When captured, the
    ''' first non-zero of Cap1, Cap2 and Cap3 is the amount; otherwise it is the 54 balance from
    ''' mSALDOS plus this run's 42 Total, which is why it runs after p_42_FondoAhorro in
    ''' ProcesarCalculoFiniquito. This method assigns EX44 and p_44A_LiquidacionFondoAhorroEmpresa
    ''' then adds to it, so their order matters.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                   , ByVal mPERIODO As CLS_PERIODO _
                                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                   , ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        'Clave..........:   44.- LiquidacionFondoAhorroTrabajador()
        Try
            With mCONCEPTOS.Item("44")

                '********************************************************
                ''Obtenemos el Gravado Proporcional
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
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    ' Without a 54 balance, Total and Exento are not reset, so 42 is added to
                    ' whatever 44 held before. Example: a balance of 6000 and a 42 Total of 250
                    ' give 6250, all exempt.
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
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same payout for concept 44A using the 54A balance. It adds its exempt amount to EX44 rather
    ''' than replacing it, so EX44 ends as the sum of 44 and 44A when this runs after
    ''' p_44_LiquidacionFondoAhorroTrabajador.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                        , ByVal mPERIODO As CLS_PERIODO _
                                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        'Clave..........:   44A.- LiquidacionFondoAhorroEmpresa()
        Try
            With mCONCEPTOS.Item("44A")

                '********************************************************
                ''Obtenemos el Gravado Proporcional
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
                    ' As in 44, the 42 Total is added to the balance. Example: a 54A balance of
                    ' 6000 and a 42 Total of 250 give 6250, and EX44 grows by 6250.
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total += .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes concept 45 and mirrors it into concept 49, with the exempt split in EX49. The day
    ''' count is DNOM when it is non-zero, otherwise DVIG, plus SEPD and DPEND, and the exempt limit
    ''' is one daily UMA or minimum wage per day. When captured, Cap1 is the amount and is fully
    ''' exempt; otherwise the amount is SueldoDiario times days times a rate chosen by worker type.
    ''' Nothing is added to PGR1 here.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                            , ByVal mPERIODO As CLS_PERIODO _
                                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                            , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                            , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        'Clave..........:   45.-VALES DE DESPENSA()
        'Descripcion....:   Calcula el Monto que se va a Pagar en el concepto VALES DE DESPENSA,
        '                   el importe dependera de la duracion del periodo,
        '                   los dias trabajados,
        '                   y si no existe Saldo o Percepcion de Vales de Despensa el Aguinaldo

        Dim mTRABAJADORh As CLS_TRABAJADORc
        Dim mPERIODOh As CLS_PERIODO
        Dim mCONCEPTOSh As CLS_COLLECTION_CONCEPTOS

        ' An Integer, so fractional day totals from DVIG, DNOM, SEPD or DPEND are stored as whole
        ' numbers.
        Dim mDiasExtra As Integer
        Dim mExentoValeDespensa As Double
        Try

            mPERIODOh = mPERIODO
            mTRABAJADORh = mTRABAJADOR
            mCONCEPTOSh = mCONCEPTOS
            CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADORh.Clave.Trim, mPERIODOh.Ejercicio, mPERIODOh.MesAcumula)
            CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADORh.Clave.Trim, mPERIODOh.Ejercicio, mPERIODOh.MesAcumula)
            '1. VALIDAMOS SI Dias Trabajador Tiene Valor diferente de 0 & Dias de Nomina = 0
            'Validamos si la variable
            If mCONCEPTOSh("DVIG").Total <> 0 And mCONCEPTOSh("DNOM").Total = 0 Then
                ' If both DVIG and DNOM are zero, none of these branches runs and the count starts
                ' at 0.
                mDiasExtra = mCONCEPTOSh("DVIG").Total
                'Validamos si Días trabajados es diferente y dias de Nomina tiene un Valor. Entonces procede
            ElseIf mCONCEPTOSh("DVIG").Total = 0 And mCONCEPTOSh("DNOM").Total <> 0 Then
                mDiasExtra = mCONCEPTOSh("DNOM").Total
                'Validamos que Dias Trabajados tenga un Valor diferente de 0 y Dias en Nomina tambien. Si es esta la condición Se prodecera a Pagar Dias En nomina
            ElseIf mCONCEPTOSh("DVIG").Total <> 0 And mCONCEPTOSh("DNOM").Total <> 0 Then
                mDiasExtra = mCONCEPTOSh("DNOM").Total
            End If
            'Aqui se le suman los Dias De septimo dia, MAS los Dias pendientes
            mDiasExtra = mDiasExtra + mCONCEPTOSh("SEPD").Total + mCONCEPTOSh("DPEND").Total

            '2.  OBTENEMOS SU EXENTO
            mExentoValeDespensa = IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, _
                            gPARAMS02.SalarioMinimoDf)
            ' The multiplication by 30 and the division by 30 below cancel out, leaving the daily
            ' base times the day count. Example: a base of 100 and 15 days give a limit of 1500.
            mExentoValeDespensa *= 30
            'Obtenemos el Monto que va a Pagar Por Dia
            mExentoValeDespensa /= 30
            'Obtenemos el Exento que Tiene que salir Por los dias que va a Pagar
            mExentoValeDespensa *= mDiasExtra

            'Obtenemos Su CALCULO, si esta capturado localizamos el cual vamos a Tomar
            Dim mPagoVales As Double = 0
            ' 45 is cleared before either branch, so if an exception stops the method from here
            ' on, 45 holds zero or the new amount and never a previous one.
            mCONCEPTOSh.Item("45").Total = mPagoVales
            If mCONCEPTOSh.Item("45").Capturado Then
                ' A captured amount is treated as fully exempt and does not go through the limit.
                mPagoVales = mCONCEPTOSh.Item("45").Cap1
                mCONCEPTOSh.Item("45").Total = mPagoVales
                'Obtener el Gravado Invertido
                mCONCEPTOSh.Item("49").Total = mCONCEPTOSh.Item("45").Total
                mCONCEPTOSh.Item("EX49").Total = mPagoVales
                mCONCEPTOSh.Item("49").Exento = mPagoVales
                mCONCEPTOSh.Item("49").Gravado = mCONCEPTOSh.Item("49").Total - mCONCEPTOSh.Item("49").Exento
            Else
                'Si no existe capturado Obtenemos una Cantidad Automáticamente
                Dim FactorDia As Double
                ' The rate depends only on the first character of the trimmed worker type: S
                ' selects ValesDespensaSp, and anything else selects ValesDespensaCp.
                If Mid(mTRABAJADORh.TipoTrabajador.Trim, 1, 1) = "S" Then
                    FactorDia = gPARAMS02.ValesDespensaSp
                Else
                    FactorDia = gPARAMS02.ValesDespensaCp
                End If

                'Obtenemos el Pago de Vales Diario
                mPagoVales = mTRABAJADORh.SueldoDiario * mDiasExtra * FactorDia
                'Tomamos su Cantidad
                mCONCEPTOSh.Item("45").Total = mPagoVales
                'Validamos si el Importe de Vales es Igual o Menor que el Exento, 
                'El Gravado es 0, Si no calculamos su Gravado
                Dim ExentoVales As Double = IIf(mCONCEPTOSh.Item("45").Total <= mExentoValeDespensa, mCONCEPTOSh.Item("45").Total, mExentoValeDespensa)
                ' Concept 49 carries the same amount with the split: exempt up to the limit and
                ' taxable beyond it. Example: SueldoDiario 300, 15 days and a rate of 0.1 give
                ' 450, which under a limit of 1500 is all exempt.
                mCONCEPTOSh.Item("49").Total = mCONCEPTOSh.Item("45").Total
                mCONCEPTOSh.Item("EX49").Total = ExentoVales
                mCONCEPTOSh.Item("49").Exento = ExentoVales
                mCONCEPTOSh.Item("49").Gravado = mCONCEPTOSh.Item("49").Total - mCONCEPTOSh.Item("49").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADORh.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 45A only from captured values: Cap2 as an amount, or Cap1 as a monthly
    ''' amount prorated over days worked and capped at 30 daily UMA or minimum wages, rounded to a
    ''' whole number. When the concept is not captured, the Total stays zero. The result is fully
    ''' taxable and added to PGR1.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                , ByVal mPERIODO As CLS_PERIODO _
                                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Clave..........:   45A.- COMPLEMENTO DE VALES
        'Descripcion....:   obten el total del complemento de vales de despensa
        Try
            With mCONCEPTOS
                Dim mTRABAJADORh As CLS_TRABAJADORc = mTRABAJADOR
                Dim mANUALESh As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mPERIODOh As CLS_PERIODO = mPERIODO
                .Item("45A").Total = 0

                '****************************************************
                mTRABAJADORh.LoadKardexBasico()
                Dim mDiasMes As Double
                Dim mDiasTrabajados As Double
                Dim mDiasAcumulado As Double

                mDiasMes = DateTime.DaysInMonth(mPERIODOh.FechaInicial.Year, mPERIODOh.FechaInicial.Month)

                ' Days worked add vacation, seventh-day and pending days to DVIG, subtract DAUS
                ' and add DIASO, so all these concepts must be set before this runs. Example: DVIG
                ' 10, DVAC 3, SEPD 2, DPEND 0, DAUS 1 and DIASO 0 give 14 days.
                mDiasTrabajados = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                mDiasTrabajados -= .Item("DAUS").Total
                mDiasTrabajados += .Item("DIASO").Total

                mDiasAcumulado = mANUALESh.Item("DVIG").AcumuladoMensual + mANUALESh.Item("DVAC").AcumuladoMensual + mANUALESh.Item("SEPD").AcumuladoMensual + mANUALESh.Item("DPEND").AcumuladoMensual
                mDiasAcumulado -= mANUALESh.Item("DAUS").AcumuladoMensual
                mDiasAcumulado += mANUALESh.Item("DIASO").AcumuladoMensual
                '****************************************************
                ''Obtenemos el Gravado Proporcional
                Dim ExentoDuplicadoVales As Double
                ExentoDuplicadoVales = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ExentoDuplicadoVales *= 30
                ' Math.Round rounds a value ending in exactly .5 to the even whole number.
                ' Example: 30 times 108.57 is 3257.1, rounded to 3257.
                ExentoDuplicadoVales = Math.Round(ExentoDuplicadoVales, 0)
                If .Item("45A").Capturado Then
                    'Obtenemos el Gravado Capturado ()
                    'Obtener el total de dias de pago
                    If .Item("45A").Cap2 <> 0 Then
                        ' A Cap2 amount is taken as is and is not held to the cap.
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        '****************************************************
                        .Item("45A").Total = .Item("45A").Cap1 / 30 * mDiasTrabajados
                        ' Example: Cap1 900 over 14 days gives 900 / 30 * 14 = 420, under a cap of
                        ' 3257, while Cap1 9000 would give 4200 and be cut to 3257.
                        If .Item("45A").Total > ExentoDuplicadoVales Then
                            .Item("45A").Total = ExentoDuplicadoVales
                        End If
                        '****************************************************
                    End If
                End If

                .Item("PGR1").Total += .Item("45A").Total
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 49Y to the first non-zero of Cap1, Cap2 and Cap3 when captured, or otherwise to
    ''' the 64 balance from mSALDOS. Without a 64 balance the Total keeps its previous value. No
    ''' exempt split or PGR1 change is made here.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                               , ByVal mPERIODO As CLS_PERIODO _
                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                               , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                               , ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        'Clave..........:   49Y.- LiquidacionCajaAhorro()
        Try
            With mCONCEPTOS.Item("49Y")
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
                    If mSALDOS.Item("64") IsNot Nothing Then
                        .Total = mSALDOS.Item("64").Saldo
                    End If
                End If
                '********************************************************
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 49Z only from captured values, taking the first non-zero of Cap1, Cap2 and
    ''' Cap3. When the concept is not captured, the Total is left as it was. In
    ''' ProcesarCalculoFiniquito it runs just before 49Y.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                               , ByVal mPERIODO As CLS_PERIODO _
                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                               , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                               , ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        'Clave..........:   49Z.- LiquidacionInteresesCaja()
        Try
            With mCONCEPTOS.Item("49Z")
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
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Hands the whole step to MOD_FUNCIONES.CalculaISRFiniquitoIncisoC, passing the AplicaPagoSubs
    ''' flag through. Because it is Overridable, a subclass can replace the step.
    ''' ProcesarCalculoFiniquito calls it after the c_PERC, c_EXEN and c_PGR1 steps and before the
    ''' other d_ formulas.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                             , ByVal mPERIODO As CLS_PERIODO _
                                                             , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                             , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                             , ByVal AplicaPagoSubs As Boolean)
        'Clave..........:   052.- ISPT_() pendiente
        'Descripcion....:   Calcula el Monto que se va a Pagar en el concepto ISPT_,
        '                   el impuesto ya estara calculado
        Try
            MOD_FUNCIONES.CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 53 from Cap1 when captured, or otherwise copies 45's Total, with a negative 45
    ''' treated as zero. It reads 45, so it must run after p_45_ValesDespensa_FIN, as it does in
    ''' ProcesarCalculoFiniquito.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Clave..........:   53.- VALES_DESPENSA
        'Descripcion....:   obten el total de vale de despensa total. En caso de existir un importe a cuenta se resta al total
        Try
            With mCONCEPTOS
                ''Obtenemos el Gravado Proporcional
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                Else
                    If .Item("45").Total < 0 Then
                        .Item("53").Total = 0
                    Else
                        .Item("53").Total = .Item("45").Total
                    End If
                End If
                'Cantidades que se van a tomar del Vales De despensa
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept 54B as the first non-zero captured value, or otherwise as the 54 and 54A
    ''' balances plus twice this run's 42 Total, minus what 54B has accumulated this year. A missing
    ''' 54A balance counts as zero, but a missing 54 balance leaves 54B unchanged even when 54A
    ''' exists. Example: balances of 5000 and 5000, a 42 Total of 200 and 1000 accumulated give 5000
    ''' + 5000 + 400 - 1000 = 9400.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        'Clave..........:   54B.- DevFondoAhorroTrabajador
        'Descripcion....:   obten el total de DevFondoAhorroTrabajador 
        Try
            Dim mExentoAcumulado As Double = mANUALES.Item("54B").AcumuladoAnual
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
                        .Total = mSALDOS.Item("54").Saldo + If(mSALDOS.Item("54A") Is Nothing, 0, mSALDOS.Item("54A").Saldo) + (mCONCEPTOS.Item("42").Total * 2) - mExentoAcumulado
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 58, starting from zero. When captured it takes Cap1; otherwise it stays
    ''' zero unless DVIG is non-zero. With days present, either the fixed
    ''' gPARAMS02.CuotaSindicalMonto applies, or 3% of SueldoDiario per day of DVIG plus DPEND minus
    ''' DAUS for CategoriaFactor S. Example: SueldoDiario 400 and 15 days give 400 * 0.03 * 15 =
    ''' 180.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        'Aumentamos un  3% el monto
        Try
            Dim mTRABAJADORh As CLS_TRABAJADORc = mTRABAJADOR
            Dim FactorSueldo As Double = IIf(mCONCEPTOS.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mDiasExtra As Double

            mCONCEPTOS.Item("58").Total = 0
            'Validamos si el concepto trae Capturada la Cuota sindical

            If mCONCEPTOS.Item("58").Capturado Then
                'Añadimos el Valor
                mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1
            Else
                'Obtenemos los Dias que se van a tomar en Cuenta
                'Validamos que la Variable de los dias vigentes sea diferente de 0
                If mCONCEPTOS.Item("DVIG").Total <> 0 Then
                    ' And binds tighter than Or, so this condition has two alternatives. The first
                    ' is a worker with CategoriaFactor S and a non-zero CuotaSindicalMonto in a
                    ' company outside the listed keys. The second is any worker of company 005
                    ' whose ClaveSucursal is not 005, whatever the category or amount. Company 005
                    ' is not in the list, so its S workers also reach the fixed amount through the
                    ' first alternative when that amount is non-zero.
                    If mTRABAJADORh.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And _
                    (mTRABAJADORh.ClaveCompania.Trim <> "001" And mTRABAJADORh.ClaveCompania.Trim <> "002" And _
                     mTRABAJADORh.ClaveCompania.Trim <> "003" And mTRABAJADORh.ClaveCompania.Trim <> "004" And _
                     mTRABAJADORh.ClaveCompania.Trim <> "006" And mTRABAJADORh.ClaveCompania.Trim <> "012" And _
                     mTRABAJADORh.ClaveCompania.Trim <> "009") Or _
                    (mTRABAJADORh.ClaveCompania.Trim = "005" And mTRABAJADORh.ClaveSucursal.Trim <> "005") Then

                        'Cuota sindical fija
                        mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto

                    ElseIf mTRABAJADORh.CategoriaFactor.Trim = "S" Then
                        'Tomamos los Dias Trabajados
                        mDiasExtra = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DPEND").Total - mCONCEPTOS.Item("DAUS").Total
                        'Tomamos los Dias Trabajados y los multiplicamos por el 3% de importe
                        mCONCEPTOS.Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * mDiasExtra
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Applies concept 58A only for companies 009 and 012, to workers with CategoriaFactor S and at
    ''' least one DNOM day. When captured, Cap1 is the amount; otherwise the concept tops the
    ''' month's accumulated 58A up to 69, so 40 already deducted gives 29. At 69 or more, the Total
    ''' is left as it was.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mCONCEPTOSh As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mANUALESh As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mTRABAJADORh As CLS_TRABAJADORc = mTRABAJADOR
                If mTRABAJADORh.ClaveCompania.Trim = "009" Or mTRABAJADORh.ClaveCompania.Trim = "012" Then
                    If mTRABAJADORh.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1 Then
                        If .Item("58A").Capturado Then
                            .Item("58A").Total = .Item("58A").Cap1
                        ElseIf mANUALESh.Item("58A").AcumuladoMensual < 69 Then
                            .Item("58A").Total = 69 - mANUALESh.Item("58A").AcumuladoMensual
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as 58A for concept 58B, but topping the month's accumulated value up to 5: an
    ''' accumulated 2 gives 3, and 5 or more leaves the Total as it was.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mCONCEPTOSh As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mANUALESh As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mTRABAJADORh As CLS_TRABAJADORc = mTRABAJADOR
                If mTRABAJADORh.ClaveCompania.Trim = "009" Or mTRABAJADORh.ClaveCompania.Trim = "012" Then
                    If mTRABAJADORh.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1 Then
                        If .Item("58B").Capturado Then
                            .Item("58B").Total = .Item("58B").Cap1
                        ElseIf mANUALESh.Item("58B").AcumuladoMensual < 5 Then
                            .Item("58B").Total = 5 - mANUALESh.Item("58B").AcumuladoMensual
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 66 only when concept 56 has a non-zero Total and clears it otherwise. When
    ''' captured, the first non-zero of Cap1, Cap2 and Cap3 is the amount, and all zero gives zero.
    ''' Otherwise the amount is gPARAMS02.PolizaSeguroInfonavit minus what 66 has accumulated in the
    ''' bimester, never below zero; a policy of 15 with 10 accumulated gives 5.
    ''' ProcesarCalculoFiniquito calls it only when DVIG is above zero.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mCONCEPTOSh As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mANUALESh As CLS_COLLECTION_CONCEPTOS = mANUALES
                'Obtenemos el importe total si se encuentra en el Campos de la  percepción de Descuentos de Infonavit
                If .Item("56").Total <> 0 Then
                    'Validamos si el concepto trae Capturado el Seguro de vivienda
                    If .Item("66").Capturado Then
                        '***********************************************************
                        'Validamos que la captura si tenga un valor
                        If .Item("66").Cap1 <> 0 Then
                            'Asignamos el valor
                            .Item("66").Total = .Item("66").Cap1

                        ElseIf .Item("66").Cap2 <> 0 Then
                            'Asignamos el valor
                            .Item("66").Total = .Item("66").Cap2

                        ElseIf .Item("66").Cap3 <> 0 Then
                            'Asignamos el valor
                            .Item("66").Total = .Item("66").Cap3
                        Else
                            .Item("66").Total = .Item("66").Cap1
                        End If
                        '***********************************************************
                    Else
                        If mANUALESh.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALESh.Item("66").AcumuladoBimestral
                        Else
                            .Item("66").Total = 0
                        End If
                    End If
                Else
                    .Item("66").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 99 to Cap1 when captured and otherwise leaves it unchanged.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                       , ByVal mPERIODO As CLS_PERIODO _
                                       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Clave..........:   99.- SobreGiro_() 

        Try
            With mCONCEPTOS
                '********************************************************
                ''Obtenemos el Gravado Proporcional
                If .Item("99").Capturado Then .Item("99").Total = .Item("99").Cap1

                '********************************************************
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DINCAP to Cap1 when captured; otherwise counts the worker's absence rows of type I. The
    ''' range is the cut-off dates when TipoCorteIncapacidades is A, or the period dates otherwise.
    ''' A worker whose FechaUltimoMov falls inside that range is counted from that date. Because the
    ''' method is Overridable, a subclass can replace the counting.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                 , ByVal mPERIODO As CLS_PERIODO _
                                                 , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Clave..........:   015.-DINCAP_()
        'Descripcion....:   Obtine el total de los dias de incapacidad genral
        Try
            Dim mTRABAJADORh As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOSh As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODOh As CLS_PERIODO = mPERIODO
            Dim mFechaInicial As DateTime
            Dim mFechaFinal As DateTime
            Dim mTDAUSENTISMOS As DataTable
            Dim mSelect As String
            Dim mCount As Integer = 0

            If mCONCEPTOSh.Item("DINCAP").Capturado Then
                'Si se captura un valor
                mCONCEPTOSh.Item("DINCAP").Total = mCONCEPTOSh.Item("DINCAP").Cap1

            Else
                'Si nolo ha capturado obtenemos dias de incapacidad
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    mFechaInicial = mPERIODOh.FechaCorteInicial
                    mFechaFinal = mPERIODOh.FechaCorteFinal
                Else
                    mFechaInicial = mPERIODOh.FechaInicial
                    mFechaFinal = mPERIODOh.FechaFinal
                End If

                ' Both bounds are inclusive, and a last movement outside the range leaves the
                ' start unchanged. Example: for a 15-day range with FechaUltimoMov on its 10th
                ' day, only rows from that day to the end, six days, are counted.
                If mTRABAJADORh.FechaUltimoMov >= mFechaInicial And mTRABAJADORh.FechaUltimoMov <= mFechaFinal Then
                    mFechaInicial = mTRABAJADORh.FechaUltimoMov
                End If

                mTDAUSENTISMOS = mTRABAJADORh.GetAusentismos()
                If mTDAUSENTISMOS IsNot Nothing Then
                    mSelect = "(fecha_ausentismo>=#" & Format(mFechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                    ' Every matching row counts as one, so two rows for the same date add two; a
                    ' Nothing table gives 0.
                    mCount = mTDAUSENTISMOS.Select(mSelect).Length
                End If

                mCONCEPTOSh.Item("DINCAP").Total = mCount
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DIASF to Cap1 when captured. Otherwise, only when PagoVigencia is NO, it counts this
    ''' worker's rows in gdtFALTAS, capped at 6 for ClaveTipoNomina 1. With any other PagoVigencia,
    ''' DIASF is left as it was. Because the method is Overridable, a subclass can replace it.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                 , ByVal mPERIODO As CLS_PERIODO _
                                                 , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Clave..........:   018.-DIASF_()
        'Descripcion....:   Obtine el total de los dias de faltas injustificadas del periodo 
        Try
            Dim mTRABAJADORh As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOSh As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODOh As CLS_PERIODO = mPERIODO
            Dim mDIASF As Integer = 0
            Dim mFechaInicial As DateTime
            Dim mFechaFinal As DateTime
            If mCONCEPTOSh.Item("DIASF").Capturado Then
                mCONCEPTOSh.Item("DIASF").Total = mCONCEPTOSh.Item("DIASF").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaInicial = mPERIODOh.FechaCorteInicial
                        mFechaFinal = mPERIODOh.FechaCorteFinal
                    Else
                        mFechaInicial = mPERIODOh.FechaInicial
                        mFechaFinal = mPERIODOh.FechaFinal
                    End If

                    If mTRABAJADORh.FechaUltimoMov >= mFechaInicial And mTRABAJADORh.FechaUltimoMov <= mFechaFinal Then
                        mFechaInicial = mTRABAJADORh.FechaUltimoMov
                    End If

                    ' The filter matches the column cve146 against the trimmed worker key, and
                    ' every matching row of gdtFALTAS counts as one day.
                    Dim mCriterio As String = "(cve146='" & mTRABAJADORh.Clave.Trim & "')"

                    '' LAS FALTAS YA VIENEN CALCULADAS 
                    mDIASF = gdtFALTAS.Select(mCriterio).Length
                    ' For ClaveTipoNomina 1 the count is capped at 6: 8 rows give 6, and 4 rows
                    ' stay 4.
                    If mTRABAJADORh.ClaveTipoNomina.Trim = "1" And mDIASF > 6 Then
                        mDIASF = 6
                    End If
                    mCONCEPTOSh.Item("DIASF").Cap1 = mDIASF
                    mCONCEPTOSh.Item("DIASF").Total = mDIASF
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVIG from Cap1 when Cap1 is non-zero or the concept is captured. Otherwise it is the
    ''' worker's DiasTrabajados minus DVAC, limited to 15 minus DVAC when all of these hold:
    ''' PagoConfianza is on, the worker type is not SA, IsMesFin is true, the period has 15 or more
    ''' days and DiasTrabajados exceeds 15. Negative results become zero. DVAC must be set before
    ''' this runs.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADorc _
                                          , ByVal mPERIODO As CLS_PERIODO _
                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                          , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                          , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                          , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Clave..........:   004.-Obtine los Dias trabajados de un Trabajador
        'Descripcion....:   calcula el total de dias para Trabajadores Fijos o Eventuales
        Dim mTRABAJADORh As CLS_TRABAJADORc
        Try
            mTRABAJADORh = mTRABAJADOR
            Dim mPERIODOh As CLS_PERIODO = mPERIODO
            Dim mCONCEPTOSh As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Unlike most concepts, a non-zero Cap1 counts as captured even when Capturado is
            ' false.
            If mCONCEPTOSh.Item("DVIG").Cap1 <> 0 Or mCONCEPTOSh.Item("DVIG").Capturado Then
                mCONCEPTOSh.Item("DVIG").Total = mCONCEPTOSh.Item("DVIG").Cap1
            ElseIf gPARAMS02.PagoConfianza Then
                If mTRABAJADORh.TipoTrabajador.Trim <> "SA" And mPERIODOh.IsMesFin Then
                    ' Example: DiasTrabajados 16, DVAC 3 and a 16-day period give 15 - 3 = 12;
                    ' with DiasTrabajados 14 the result is 14 - 3 = 11.
                    If ((mPERIODOh.Dias >= 15 And mTRABAJADORh.DiasTrabajados > 15)) Then
                        mCONCEPTOSh.Item("DVIG").Total = 15 - mCONCEPTOSh.Item("DVAC").Total
                    Else
                        mCONCEPTOSh.Item("DVIG").Total = (mTRABAJADORh.DiasTrabajados - mCONCEPTOSh.Item("DVAC").Total)
                    End If
                Else
                    mCONCEPTOSh.Item("DVIG").Total = (mTRABAJADORh.DiasTrabajados - mCONCEPTOSh.Item("DVAC").Total)
                End If
            Else
                mCONCEPTOSh.Item("DVIG").Total = (mTRABAJADORh.DiasTrabajados - mCONCEPTOSh.Item("DVAC").Total)
            End If

            ' A DVAC larger than the day count would give a negative result, which is clamped to
            ' zero.
            If mCONCEPTOSh.Item("DVIG").Total < 0 Then mCONCEPTOSh.Item("DVIG").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADORh.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the worker's absence rows of types F, I, O, P, R, S and PE between the period's
    ''' cut-off dates into DAUS and subtracts them from DVIG, never going below zero. Because DVIG
    ''' is reduced rather than recomputed, each call subtracts DAUS again, so this must run once per
    ''' calculation and after DVIG is set.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADorc _
                                          , ByVal mPERIODO As CLS_PERIODO _
                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                          , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                          , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                          , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mTRABAJADORh As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOSh As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODOh As CLS_PERIODO = mPERIODO
            Dim rMesCalculo As Integer = CInt(mPERIODOh.FechaCorteFinal.Month.ToString) - 1
            Dim rAnioCalculo As Integer = mPERIODOh.FechaCorteFinal.Year.ToString
            If rMesCalculo <= 0 Then
                rMesCalculo = 12
                rAnioCalculo = rAnioCalculo - 1
            End If

            Dim mFechaInicial As Date = CDate("23" & "/" & rMesCalculo & "/" & rAnioCalculo)
            Dim mFechaFinal As Date = CDate("22" & "/" & mPERIODOh.FechaCorteFinal.Month.ToString & "/" & mPERIODOh.FechaCorteFinal.Year.ToString)
            Dim mTDAUSENTISMOS As DataTable = mTRABAJADORh.GetAusentismos()
            Dim mSelect As String
            Dim mCount As Integer
            If mTDAUSENTISMOS IsNot Nothing Then
                ' The range uses FechaCorteInicial and FechaCorteFinal, both inclusive, and each
                ' matching row counts as one day.
                mSelect = "(fecha_ausentismo>=#" & Format(mPERIODOh.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPERIODOh.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                mCount = mTDAUSENTISMOS.Select(mSelect).Length
            End If

            mCONCEPTOSh.Item("DAUS").Total = 0
            mCONCEPTOSh.Item("DAUS").Total = mCount

            ' Example: DVIG 12 with 3 matching rows leaves DVIG at 9, while 15 rows would leave 0.
            mCONCEPTOSh.Item("DVIG").Total -= mCONCEPTOSh.Item("DAUS").Total
            If mCONCEPTOSh.Item("DVIG").Total < 0 Then
                mCONCEPTOSh.Item("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds the net TOTA = PERC - DEDU to a whole unit and books the difference as REDO, which is
    ''' added to DEDU so that PERC - DEDU afterwards equals the rounded TOTA. Example: a net of
    ''' 1234.56 rounds to 1235, REDO is -0.44 and DEDU falls by 0.44; a net of 1234.40 rounds to
    ''' 1234 with REDO 0.40.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                 , ByVal mPERIODO As CLS_PERIODO _
                                                 , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ''Funcion para La obtencion del total de Redondeo
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                ' Math.Round rounds halves to the even number: 1234.50 gives 1234 and REDO 0.50,
                ' while 1235.50 gives 1236 and REDO -0.50.
                Dim mTotalRedondeo As Double = Math.Round(.Item("TOTA").Total, 0)
                Dim rImporteRedondeo As Double = .Item("TOTA").Total - mTotalRedondeo
                ' The difference is rounded to two decimals to drop the tiny remainders that
                ' subtracting Doubles can leave.
                rImporteRedondeo = Math.Round(rImporteRedondeo, 2)
                .Item("REDO").Total = rImporteRedondeo
                .Item("TOTA").Total = mTotalRedondeo
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " + ex.Message)
        End Try
        '***************************TOTA******NOMINA******EN****EFECTIVO***************************
    End Function

    ''' <summary>
    ''' Wraps EXENTOS_INDEMNIZACION_G_ in its own error handling. ProcesarCalculoFiniquito calls it
    ''' right after concepts 32, 32A, 32B and 33 have their Totals.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                             , ByVal mPERIODO As CLS_PERIODO _
                                             , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Clave..........:   100.-EXENTOS INDEMNIZACION()
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the whole settlement calculation for one worker in a fixed order over the shared
    ''' concept collection, so each step sees what earlier steps wrote. The order is: day counts,
    ''' the perception formulas, the c_EXENTOS_INDEMNIZACION_ step, premiums and savings-fund
    ''' payouts, the c_PERC, c_EXEN and c_PGR1 steps, deductions, then provisions and final totals.
    ''' LiqPrestamos is passed only to fnAplicaSaldoSyDeducciones. mFINIQUITO goes only to the 20A,
    ''' 20B, 30, 32, 32A and 33 formulas and, through AplicaPagoSubs, to d_51.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADOrc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                        , ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION _
                                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mFINIQUITO As CLS_FINIQUITO _
                                        , ByVal LiqPrestamos As Boolean)
        Try

            '*****************************************************************************
            '*****************  INICIO FINIQUITO  ****************************************
            '*****************************************************************************
            ''********************   INCIO PROCESO BASICO    *********************
            c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' c_SEPD_SeptimoDia runs only for SEMANAL periods whose TipoNomina is not 6.
            ' p_45_ValesDespensa_FIN and p_45A_ComplementoVales_FIN_ read SEPD later.
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If


            '*****************************************************************************
            '*****************  INICIO FINIQUITO  ****************************************
            '*****************************************************************************
            'SUELDO
            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            ''SEPTIMO DIA
            p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ''A LICENCIAS Y SUSPENSIONES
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
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            'HORAS DOBLES Y TRIPLES EN FINIQUITOS
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            'NUEVO CONCEPTO POR LA REFORMA LABORAL
            p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' p_20A_VacacionesProporcion runs before p_21_PRIMA_VACACIONAL_FIN_ because it writes
            ' DVAC and may copy its day count into concept 21 and mark 21 captured, which decides
            ' the branch p_21 takes.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Reads the year's EX30 from mANUALES to find how much of the exemption is left.
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Concepts 32, 32A, 32B and 33 have their Totals at this point, before
            ' c_EXENTOS_INDEMNIZACION_ below runs.
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            'EXENTOS_INDEMNIZACION
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ''AREA DE PERCEPCIONES SALDO A FAVOR EMPLEADO, SDO EN CONTRA DE EMPLEADO, HORAS EXTA, PREMIOS, QUINQUENIO, AYUDA, DOCENMIENTO, COMPENSACIONES, PENSION, FALTAS,SUBSIDIOS, RETARDOS, INFONAVIT
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' p_40B adds 40B to PGR1 here, before p_41C_PREMIO_ASISTENCIA_CC_FIN_ adds 41C to 40B,
            ' so the 41C amount enters PGR1 only through 41C itself.
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' p_42_FondoAhorro comes before the payouts 44 and 44A, which add 42's Total to their
            ' balances.
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' 44 assigns EX44 and 44A adds to it, so swapping these two calls would lose the 44A
            ' part of EX44.
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            ' p_45_ValesDespensa_FIN reads DVIG, DNOM, SEPD and DPEND and must come before
            ' d_53_VALES_DESPENSA_FIN, which copies 45.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            ''AREA DE AJUSTES
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' These three steps run after every perception formula above. c_PERC_PERCEPCIONES_ is
            ' called again near the end, after the deductions and provisions.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'AREA DE DEDUCCIONES 
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' Receives the settlement's AplicaPagoSubs flag and runs after the three steps above
            ' and before the other d_ formulas below.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' d_56_CreditoInfonavit runs only when DVIG is above zero, and so does
            ' d_66_SEGURO_VIVIENDA_FIN_ further down, which also needs concept 56 to be non-zero.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' d_58_CUOTA_SINDICAL_FIN_ reads DVIG, DPEND and DAUS, and d_58A and d_58B read DNOM,
            ' so they run after the day-count block at the top.
            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)


            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            If mCONCEPTOS.Item("DVIG").Total > 0 Then d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ''PROVISIONES IMSS, INFONAVIT, SAR, VACA., PRIMA
            ''AGUINALDO Y TOTALES DE REDONDE0, PERC., DEDUC.

            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '*****************************************************************************
            '*************************  FIN FINIQUITO IMSS  ******************************
            '*****************************************************************************

        Catch ex As Exception
            ' An exception that reaches here skips every remaining step; it is shown and
            ' passed on, so the caller does not take the partly calculated settlement.
            MessageBox.Show("ProcesarCalculoFiniquito : " + ex.Message)
            Throw
        End Try
    End Sub

#End Region
End Class
