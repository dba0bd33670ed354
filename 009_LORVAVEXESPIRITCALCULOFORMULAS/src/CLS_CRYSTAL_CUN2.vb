' Computes payroll concept amounts for one worker by writing Total, Cap1, Exento and Gravado into
' string-keyed entries of the concept collection. Each public method handles one concept, and a
' captured value (Capturado with Cap1) generally replaces the calculated one. Several methods add
' their total into the shared "PGR1" or "PGR2" entries, so those entries must exist and each
' method should run once per calculation. The overtime method merges time records by week, splits
' hours into doubles and triples, and calls the private helpers, which return amount arrays. It
' spends a per-week exempt allowance across concepts 10, 17, 18 and 10C in that order. Each method
' catches its own exceptions and shows them in a message box instead of rethrowing.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_CUN2
    Implements I_FORMULARIO

    ''' <summary>
    ''' Fills concept 05 from a day count held in DPEND. A captured nonzero DPEND becomes the days,
    ''' and 05 is days times SueldoDiario: 3 days at 400 gives 1200. Otherwise a captured nonzero 05
    ''' Cap1 is taken directly as the amount. Otherwise, only for Operacion "N", the days are
    ''' counted from a date in the previous period up to the start of the current one.
    ''' </summary>
    Public Function p_05_DiasPendientes(mTRABAJADOR As CLS_TRABAJADORc,
                                    mPERIODO As CLS_PERIODO,
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    mSALDOS As CLS_SALDOS_COLLECTION,
                                    mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, Operacion As String)

        Try
            With mCONCEPTOS
                ' Both totals start at zero, so a captured entry whose Cap1 is 0 leaves 05 at zero
                ' instead of keeping an earlier value.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        ' 05 Cap1 keeps the day count, while 05 Total keeps the money amount.
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    If .Item("05").Capturado Then
                        If .Item("05").Cap1 <> 0 Then
                            .Item("05").Total = .Item("05").Cap1
                        End If
                    Else
                        If Operacion.Trim = "N" Then

                            ' This applies when nothing was paid in the previous period and the
                            ' last movement is "A" or "R". "And" and "Or" here do not
                            ' short-circuit, so every operand is evaluated.
                            If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                                If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                    ' With DayOfYear, DateDiff counts calendar days, and the week
                                    ' arguments do not affect the result. A movement on the 10th
                                    ' with a period starting on the 16th gives 6.
                                    .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                                    ' A date on or after the period start gives a zero or negative
                                    ' count, which is clamped to 0 days.
                                    If .Item("DPEND").Total < 0 Then
                                        .Item("DPEND").Total = 0
                                    End If
                                    .Item("05").Cap1 = .Item("DPEND").Total
                                    .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                                End If
                            ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then
                                If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                    .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                                    If .Item("DPEND").Total < 0 Then
                                        .Item("DPEND").Total = 0
                                    End If
                                    .Item("05").Cap1 = .Item("DPEND").Total
                                    .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                                End If
                            End If


                        End If


                    End If

                End If

                ' Concept 05 is always fully taxable: Exento is 0 and Gravado equals the whole
                ' Total.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try

    End Function
    Public Function p_06_RembolsoInfonavit(mTRABAJADOR As CLS_TRABAJADORc,
                                    mPERIODO As CLS_PERIODO,
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    mSALDOS As CLS_SALDOS_COLLECTION,
                                    mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                ' Without a capture, Total keeps whatever value it already holds on entry.
                If .Item("06").Capturado Then
                    .Item("06").Total = .Item("06").Cap1
                End If

                ' The whole amount is treated as exempt, so Gravado is always 0.
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try

    End Function
    Public Function p_07_CompensacionRET(mTRABAJADOR As CLS_TRABAJADORc,
                                 mPERIODO As CLS_PERIODO,
                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 mANUALES As CLS_COLLECTION_CONCEPTOS,
                                 mSALDOS As CLS_SALDOS_COLLECTION,
                                 mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With mCONCEPTOS

                ' A capture replaces Total; otherwise the incoming Total is kept.
                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1
                End If

                ' PGR1 is not reset here, so calling this method twice in one calculation would
                ' add the amount twice.
                .Item("PGR1").Total += .Item("07").Total

                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try

    End Function
    Public Function p_08_CompensacionEXT(mTRABAJADOR As CLS_TRABAJADORc,
                                mPERIODO As CLS_PERIODO,
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                mANUALES As CLS_COLLECTION_CONCEPTOS,
                                mSALDOS As CLS_SALDOS_COLLECTION,
                                mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                ' Same pattern as concept 07: a capture replaces Total, the amount goes into PGR1,
                ' and it is fully taxable.
                If .Item("08").Capturado Then
                    .Item("08").Total = .Item("08").Cap1
                End If

                .Item("PGR1").Total += .Item("08").Total

                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try

    End Function
    Public Function p_08A_CompensacionCCT(mTRABAJADOR As CLS_TRABAJADORc,
                                mPERIODO As CLS_PERIODO,
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                mANUALES As CLS_COLLECTION_CONCEPTOS,
                                mSALDOS As CLS_SALDOS_COLLECTION,
                                mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS


                ' Total is cleared first, so a worker who fails the conditions below ends with 0
                ' for this concept.
                .Item("08A").Total = 0
                ' Called before the capture check, so it runs whether or not the value is
                ' captured.
                mTRABAJADOR.LoadKardexBasico()

                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else

                    ' The amount is calculated only for active workers whose CategoriaFactor is
                    ' "S".
                    If mTRABAJADOR.Activo And mTRABAJADOR.CategoriaFactor = "S" Then
                        ' AplicaUma "SI" selects the UMA daily value, and anything else selects
                        ' SalarioMinimoDf. Either one is multiplied by 16; a daily value of 100
                        ' gives 1600.
                        Dim dSalMin As Double = CDbl(IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 16

                        ' The amount tops concept 31 up to that figure: 1600 less a concept 31
                        ' total of 1200 gives 400. Concept 31 must already be computed, and a zero
                        ' concept 31 leaves this concept at 0.
                        If .Item("31").Total <> 0 Then
                            .Item("08A").Total = dSalMin - .Item("31").Total
                        End If
                    End If
                End If
                ' Unlike 07 and 08, this concept accumulates into PGR2.
                .Item("PGR2").Total += .Item("08A").Total

                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Does nothing when no overtime collection is passed. Only the totals of 10, EX10 and 11 are
    ''' reset here. Cap1 and Exento of these entries, and all values of 17, 18, 10C, EX17 and EX18,
    ''' are accumulated onto whatever they hold on entry.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        If mCONCEPTOSHrs IsNot Nothing Then
            Try

                Dim oPeriodo = mPERIODO


                With mCONCEPTOS

                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0


                    Dim oHEtemp As CLS_TIEMPoEXTRA
                    Dim oHE As CLS_TIEMPoEXTRA
                    Dim Semana As Integer
                    Dim SemanaL As Double
                    Dim RemanenteL As Double = 0
                    Dim HorasDobles As Double
                    Dim HorasTriples As Double
                    Dim MontoDom As Double
                    Dim MontoFes As Double
                    Dim MontoDes As Double
                    Dim MontoHEx As Double
                    Dim MontoPermitido As Double
                    Dim MontoPermitidoCordura As Double
                    Dim ColTiempoExtra As New CLS_TIEMPoEXTRA_COLLECTION
                    ' Counts every input record, not weeks, and is later passed to the helpers as
                    ' SemanaL.
                    Dim SemanaIe As Integer = 0
                    Dim DatosHe() As Double
                    Dim DatosFe() As Double
                    Dim DatosDe() As Double
                    Dim DatosFij() As Double

                    Dim FactorHEDobles As Integer

                    ' Merges the input into one record per week, keyed by the week number as text.
                    ' Only a change from the previous record's week starts a new entry, so records
                    ' of the same week must be adjacent to merge.
                    For Each oHE In mCONCEPTOSHrs

                        SemanaIe += 1

                        If oHE.Semana <> Semana Then
                            oHEtemp = New CLS_TIEMPoEXTRA With {.ClaveConcepto = oHE.Semana.ToString}
                        Else
                            oHEtemp = ColTiempoExtra.Item(oHE.Semana.ToString)
                        End If
                        oHEtemp.DescansoActuales += oHE.DescansoActuales
                        oHEtemp.DescansoAnteriores += oHE.DescansoAnteriores
                        oHEtemp.DescansoTotal += oHE.DescansoTotal

                        oHEtemp.FestivoActual += oHE.FestivoActual
                        oHEtemp.FestivoAnteriores += oHE.FestivoAnteriores
                        oHEtemp.FestivoTotal += oHE.FestivoTotal

                        oHEtemp.HorasExtraActuales += oHE.HorasExtraActuales
                        oHEtemp.HorasExtraAnteriores += oHE.HorasExtraAnteriores
                        oHEtemp.HorasExtraTotales += oHE.HorasExtraTotales


                        oHEtemp.HorasExtra_fijas += oHE.HorasExtra_fijas

                        ' A merged week counts as truncated if any of its records is.
                        oHEtemp.IsSemanaTrunca = oHEtemp.IsSemanaTrunca Or oHE.IsSemanaTrunca
                        oHEtemp.ClavePeriodo = oHE.ClavePeriodo
                        oHEtemp.Semana = oHE.Semana
                        ' The new week is added only after its first record has been summed into
                        ' it; later records of that week update the same object.
                        If oHE.Semana <> Semana Then ColTiempoExtra.Add(oHEtemp)

                        Semana = oHE.Semana
                    Next oHE
                    Semana = 0
                    ' Daily base for the exempt allowance, chosen by concept 10's Exento_UMA flag.
                    MontoPermitidoCordura = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    For Each oHE In ColTiempoExtra

                        Dim DiasTrabajados As Integer
                        ' Categories starting with "Q" use 10 days and all others use 5.
                        DiasTrabajados = IIf(Mid(oPeriodo.Categoria, 1, 1) = "Q", 10, 5)

                        ' The allowance is rebuilt for every merged week. A base of 100 gives 1000
                        ' for a "Q" category and 500 otherwise.
                        MontoPermitido = MontoPermitidoCordura * DiasTrabajados
                        ' The running exempt accumulator restarts whenever the week differs from
                        ' the previous entry's.
                        If oHE.Semana <> Semana Then
                            RemanenteL = 0
                        End If
                        SemanaL = SemanaIe
                        'Limete de Hor Extras de la semana, $ de UMA
                        FactorHEDobles = IIf(Mid(oPeriodo.Categoria, 1, 1) = "Q", 18, 9)

                        ' Up to FactorHEDobles hours (18 for "Q", otherwise 9) are paid as
                        ' doubles, and the rest as triples. With 12 hours and a factor of 9, that
                        ' gives 9 doubles and 3 triples.
                        oHE.HorasExtraDobles += IIf(oHE.HorasExtraActuales >= FactorHEDobles, FactorHEDobles, oHE.HorasExtraActuales)
                        oHE.HorasExtraTriples += IIf(oHE.HorasExtraActuales >= FactorHEDobles, oHE.HorasExtraActuales - FactorHEDobles, 0)

                        ' Truncated weeks skip concepts 10, 11, 17 and 18; only the fixed hours
                        ' below are processed for them.
                        If oHE.IsSemanaTrunca = False Then
                            ' Element 0 is the amount, 1 the exempt part, 2 the taxable part, and
                            ' 3 the running exempt figure. RemanenteL is passed in as the
                            ' accumulator.
                            DatosHe = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, oHE.HorasExtraDobles, 0, SemanaL, RemanenteL, .Item("10").Exento_UMA)


                            .Item("10").Cap1 += oHE.HorasExtraDobles
                            .Item("10").Total += DatosHe(0)
                            RemanenteL += DatosHe(3)
                            MontoHEx = DatosHe(1)
                            'MontoHEx debe ser menor que MontoPermitido

                            If MontoHEx >= MontoPermitido Then
                                ' When the exempt part reaches the remaining allowance, only the
                                ' allowance is exempted and the week's allowance is used up.
                                .Item("EX10").Total += MontoPermitido
                                .Item("10").Exento += MontoPermitido
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                                MontoPermitido = 0
                            Else
                                ' Otherwise the full exempt part is taken, the taxable part goes
                                ' to PGR1, and the allowance shrinks by the exempt amount, floored
                                ' at 0.
                                .Item("EX10").Total += DatosHe(1)
                                .Item("PGR1").Total += DatosHe(2)
                                .Item("10").Exento += DatosHe(1)
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                                MontoPermitido = MontoPermitido - DatosHe(1)
                                MontoPermitido = IIf(MontoPermitido <= 0, 0, MontoPermitido)
                            End If
                            ' Triples use their own helper; their whole amount is taxable and goes
                            ' to PGR1.
                            DatosHe = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, oHE.HorasExtraTriples)
                            'MONTO TOTAL, + 200%
                            .Item("11").Cap1 += oHE.HorasExtraTriples
                            .Item("11").Total += DatosHe(0)
                            .Item("PGR1").Total += DatosHe(2)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                            ' Element 0 is used as the amount, element 1 as the exempt part, and
                            ' element 3 is added to the running accumulator.
                            DatosFe = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, oHE.FestivoActual, 0, SemanaL, RemanenteL, .Item("17").Exento_UMA)
                            .Item("17").Cap1 += oHE.FestivoActual
                            .Item("17").Total += DatosFe(0)
                            RemanenteL += DatosFe(3)
                            MontoHEx = DatosFe(1)
                            ' This branch is entered when the exempt part reaches the allowance,
                            ' or when allowance remains and there are festive hours with a nonzero
                            ' total.
                            If MontoHEx >= MontoPermitido Or (MontoPermitido > 0 And .Item("17").Total <> 0 And oHE.FestivoActual > 0) Then
                                ' With allowance left, the whole exempt part of this call is
                                ' exempted, and the allowance then drops to 0.
                                If MontoPermitido > 0 Then
                                    .Item("EX17").Total += DatosFe(1)
                                    .Item("17").Exento += DatosFe(1)
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                    MontoPermitido = 0
                                Else
                                    ' With no allowance left, nothing is exempted, and only
                                    ' Gravado is refreshed from the total.
                                    If .Item("17").Total <> 0 And MontoHEx > 0 Then

                                        .Item("EX17").Total += 0
                                        .Item("17").Exento += 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                        MontoPermitido = 0
                                    End If
                                End If
                            ElseIf MontoHEx <> 0 Then

                                ' An exempt part below the allowance is exempted in full, and the
                                ' allowance is reduced by it.
                                .Item("EX17").Total += MontoHEx
                                .Item("17").Exento += MontoHEx
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                MontoPermitido = MontoPermitido - MontoHEx
                                MontoPermitido = IIf(MontoPermitido <= 0, 0, MontoPermitido)
                            ElseIf .Item("17").Total <> 0 And MontoHEx > 0 Then

                                .Item("EX17").Total += 0
                                .Item("17").Exento += 0
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                MontoPermitido = 0
                            End If
                            ' The decision here compares element 3 of the result against the
                            ' allowance, while the partial branch exempts element 1.
                            DatosDe = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, oHE.DescansoActuales, 0, SemanaL, RemanenteL, .Item("18").Exento_UMA)
                            .Item("18").Cap1 += oHE.DescansoActuales
                            .Item("18").Total += DatosDe(0)
                            RemanenteL += DatosDe(3)
                            MontoHEx = DatosDe(3)
                            If MontoHEx >= MontoPermitido And MontoPermitido > 0 Then
                                .Item("EX18").Total += MontoPermitido
                                .Item("18").Exento += MontoPermitido
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                                MontoPermitido = 0
                            ElseIf MontoHEx > 0 And MontoPermitido > 0 And MontoHEx < MontoPermitido Then
                                .Item("EX18").Total += DatosDe(1)
                                .Item("18").Exento += DatosDe(1)
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                MontoPermitido = MontoPermitido - DatosDe(1)
                                MontoPermitido = IIf(MontoPermitido <= 0, 0, MontoPermitido)
                            Else
                                ' With no allowance left, or a zero figure from the helper,
                                ' nothing is exempted and the allowance is cleared.
                                If .Item("18").Total <> 0 And MontoHEx >= 0 Then
                                    .Item("EX18").Total += 0
                                    .Item("18").Exento += 0
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    MontoPermitido = 0
                                End If

                            End If
                        End If


                        ' Fixed hours are processed for every week, truncated or not. Their exempt
                        ' part goes into EX10 alongside the doubles, and element 1 feeds the
                        ' running accumulator.
                        DatosFij = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, oHE.HorasExtra_fijas, 0, SemanaL, RemanenteL, .Item("10C").Exento_UMA)
                        .Item("10C").Cap1 += oHE.HorasExtra_fijas
                        .Item("10C").Total += DatosFij(0)
                        RemanenteL += DatosFij(1)
                        MontoHEx = DatosFij(1)
                        ' The same three-way split as concept 18. The exempt amount is capped by
                        ' the remaining allowance, taken in full when smaller, and nothing is
                        ' exempted when the allowance is spent.
                        If MontoHEx >= MontoPermitido And MontoPermitido > 0 Then
                            .Item("EX10").Total += MontoPermitido
                            .Item("10C").Exento += MontoPermitido
                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                            MontoPermitido = 0
                        ElseIf MontoHEx > 0 And MontoPermitido > 0 And MontoHEx < MontoPermitido Then
                            .Item("EX10").Total += DatosFij(1)
                            .Item("10C").Exento += DatosFij(1)
                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                            MontoPermitido = MontoPermitido - DatosFij(1)
                            MontoPermitido = IIf(MontoPermitido <= 0, 0, MontoPermitido)
                        Else
                            If .Item("10C").Total <> 0 And MontoHEx >= 0 Then
                                .Item("EX10").Total += 0
                                .Item("10C").Exento += 0
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                                MontoPermitido = 0
                            End If

                        End If
                        ' Remembers this week so the next entry can tell whether the week changed.
                        Semana = oHE.Semana
                    Next oHE

                    'EXENTO 1er RENGLON

                    .Item("EXEN").Total += .Item("EX10").Total
                    ' EXEN receives the three exempt accumulators after all weeks are processed,
                    ' so EX10 includes both the double-hour and fixed-hour exemptions.
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total
                End With
            Catch ex As Exception
                MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
            End Try

        End If

    End Function


    ''' <summary>
    ''' Values triple hours at SueldoDiario / 8 per hour times 3. A daily wage of 400 and 3 hours
    ''' gives 50 × 3 × 3 = 450, stored as both the amount (0) and the taxable part (2). Zero or
    ''' negative hours return all zeros. After an exception the result is never assigned, so the
    ''' function returns Nothing.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR As CLS_TRABAJADORc, Horas As Double) As Double()
        Dim dHK(3) As Double
        Dim oEMP = mTRABAJADOR
        Try
            If Horas > 0 Then
                dHK(0) = oEMP.SueldoDiario / 8 * 3 * Horas
                dHK(2) = dHK(0)
                dHK(2) = dHK(0)
            End If

            SUB_HORAS_EXTRAS_TRIPLES_01_ = dHK
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Values double hours at SueldoDiario / 8 × 2 per hour. A wage at or below SalarioMinimoDf
    ''' makes the whole amount exempt. Otherwise half is exempt, up to the daily base times 10 or 5
    ''' days. Example: wage 800 and 9 hours gives 1800; half is 900, but with a base of 100 and 5
    ''' days the cap is 500. So element 1 is 500, element 2 is 1300, and element 3 is 500.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR As CLS_TRABAJADORc,
                                                mPERIODO As CLS_PERIODO,
                                                Horas As Double, MontoAnterior As Double, nExentos As Integer, AcumEx As Double, ExentoUMA As Boolean) As Double()
        Dim dHK(4) As Double
        Dim oEMP = mTRABAJADOR
        Dim oPer = mPERIODO

        Try
            Dim ValorTotalExento As Double
            Dim ValorExento As Double
            If Horas > 0 Then

                ValorExento = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim DiasTrabajados As Double = IIf(Mid(oPer.Categoria, 1, 1) = "Q", 10, 5)

                ValorTotalExento = ValorExento * DiasTrabajados

                dHK(0) = oEMP.SueldoDiario / 8 * 2 * Horas
                ' Elements 1 and 3 take the full amount here, and element 2 stays 0.
                If oEMP.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    dHK(1) = dHK(0)
                    dHK(3) = dHK(0)
                Else

                    If (dHK(0) / 2 <= ValorTotalExento) Then
                        dHK(1) = dHK(0) / 2
                        dHK(2) = dHK(0) / 2
                        dHK(3) = dHK(0) / 2
                    Else
                        dHK(1) = ValorTotalExento
                        dHK(2) = dHK(0) - ValorTotalExento
                        dHK(3) = ValorTotalExento
                    End If
                End If

                ' This applies the cap across calls using the incoming accumulator. With AcumEx
                ' 200 and a cap of 500, the exempt part becomes 300 and element 3 becomes 500.
                ' Below the cap, element 3 becomes AcumEx plus this call's exempt part.
                If AcumEx + dHK(3) > ValorTotalExento Then
                    dHK(1) = ValorTotalExento - AcumEx
                    ' An accumulator already above the cap would give a negative exempt part, so
                    ' it is floored at 0.
                    If dHK(1) < 0 Then
                        dHK(1) = 0
                    End If
                    dHK(3) = ValorTotalExento
                Else

                    dHK(3) = AcumEx + dHK(3)

                End If

            End If

            SUB_HORAS_EXTRAS_DOBLES_P_ = dHK
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Values fixed extra hours at SueldoDiario / 7 × 2 per hour. The exempt cap always uses 5
    ''' days, whatever the category, and the incoming accumulator is not applied. Example: wage 700
    ''' and 4 hours gives 800; half is 400, which is within a cap of 500 from a base of 100, so
    ''' elements 1, 2 and 3 are all 400.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR As CLS_TRABAJADORc,
                                                mPERIODO As CLS_PERIODO,
                                                Horas As Double, MontoAnterior As Double, nExentos As Integer, AcumEx As Double, ExentoUMA As Boolean) As Double()
        Dim dHK(4) As Double
        Dim oEMP = mTRABAJADOR
        Try
            Dim ValorExento As Double
            Dim ValorTotalExento As Double
            If Horas > 0 Then

                ValorExento = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ValorTotalExento = ValorExento * 5


                dHK(0) = oEMP.SueldoDiario / 7 * 2 * Horas

                If oEMP.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    dHK(1) = dHK(0)
                    dHK(3) = dHK(0)
                Else

                    If (dHK(0) / 2 <= ValorTotalExento) Then
                        dHK(1) = dHK(0) / 2
                        dHK(2) = dHK(0) / 2
                        dHK(3) = dHK(0) / 2
                    Else
                        dHK(1) = ValorTotalExento
                        dHK(2) = dHK(0) - ValorTotalExento
                        dHK(3) = ValorTotalExento
                    End If
                End If
            End If
            SUB_HORAS_EXTRAS_FIJAS_P_ = dHK
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try

    End Function

End Class
