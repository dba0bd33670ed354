' Computes overtime, holiday-worked and rest-day-worked pay for one worker in a payroll period,
' splitting each amount into exempt and taxable parts written back into the concept collection
' under concept codes. p_10_HORAS_EXTRAS_ first merges the overtime records by week, then for each
' non-truncated week splits hours into double, triple and fixed overtime and calls the private
' SUB_ helpers, which return Double arrays of gross, exempt, taxable and running-exempt amounts. A
' weekly room of five daily units (UMA or minimum wage) is used up in order by the double,
' holiday, rest-day and fixed amounts, and the exempt totals are summed into EXEN at the end. The
' other public methods each fill one captured concept directly. Errors are shown in a message box
' and not rethrown.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.HELPERS

Partial Public Class CLS_PM_PELRIRIO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Reads and writes concepts 10, EX10, 11, PGR1, 17, EX17, 18, EX18, 10C and EXEN in mCONCEPTOS
    ''' and sets no return value, so it returns Nothing and callers read the results from the
    ''' collection. Only 10, EX10 and 11 are zeroed at the start; the other concepts add onto
    ''' whatever they already hold. Nothing happens when mCONCEPTOSHrs is Nothing.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        '-----------------------------------------------------------------
        'FECHA:         23-10-2009
        'DESCRIPCION:   DOBLES
        '-----------------------------------------------------------------
        If mCONCEPTOSHrs IsNot Nothing Then
            ' A missing concept key or a helper failure lands in the catch below, which shows a
            ' message and leaves any totals already updated in place.
            Try

                With mCONCEPTOS
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0
                    Dim AcumHe As Double = 0

                    ' Holds one merged record per week, with the week number as text for its key.
                    Dim qHORASEXTRAS As New CLS_TIEMPoEXTRA_COLLECTION
                    Dim qHORASEXTRASAux As CLS_TIEMPoEXTRA
                    Dim qHORASEXTRAS_Component As CLS_TIEMPoEXTRA

                    Dim i As Integer = 0
                    Dim SemAnterior As Integer = 0

                    ' Merging relies on records of the same week arriving one after another. A
                    ' record whose Semana differs from the previous one starts a new week record;
                    ' otherwise the existing record is fetched by key and added to. After the
                    ' loop, i is the number of raw records read.
                    For Each qHORASEXTRASAux In mCONCEPTOSHrs
                        i = i + 1
                        If qHORASEXTRASAux.Semana <> SemAnterior Then
                            qHORASEXTRAS_Component = New CLS_TIEMPoEXTRA()
                            qHORASEXTRAS_Component.ClaveConcepto = qHORASEXTRASAux.Semana.ToString()
                        Else
                            qHORASEXTRAS_Component = qHORASEXTRAS.Item(qHORASEXTRASAux.Semana.ToString())
                        End If

                        With qHORASEXTRAS_Component
                            .DescansoActuales += qHORASEXTRASAux.DescansoActuales
                            .DescansoAnteriores += qHORASEXTRASAux.DescansoAnteriores
                            .DescansoTotal += qHORASEXTRASAux.DescansoTotal

                            .FestivoActual += qHORASEXTRASAux.FestivoActual
                            .FestivoAnteriores += qHORASEXTRASAux.FestivoAnteriores
                            .FestivoTotal += qHORASEXTRASAux.FestivoTotal

                            .HorasExtraActuales += qHORASEXTRASAux.HorasExtraActuales
                            .HorasExtraAnteriores += qHORASEXTRASAux.HorasExtraAnteriores
                            .HorasExtraTotales += +qHORASEXTRASAux.HorasExtraTotales
                            .HorasExtra_fijas += qHORASEXTRASAux.HorasExtra_fijas

                            .ClavePeriodo = qHORASEXTRASAux.ClavePeriodo
                            .Semana = qHORASEXTRASAux.Semana
                            ' A merged week counts as truncated if any of its records is.
                            .IsSemanaTrunca = .IsSemanaTrunca Or qHORASEXTRASAux.IsSemanaTrunca

                        End With

                        ' The new week record is added after its first values are summed in, once
                        ' per run of equal week numbers.
                        If qHORASEXTRASAux.Semana <> SemAnterior Then
                            qHORASEXTRAS.Add(qHORASEXTRAS_Component)
                        End If
                        SemAnterior = qHORASEXTRASAux.Semana
                    Next qHORASEXTRASAux
                    '-----------------------------------------
                    Dim CapHe, HePosSubs, HeAcum, Aux, ValHora As Double
                    Dim OrdHrs, HrsMaximas As Integer
                    Dim ValHoraDbl(), ValHoraTr(), ValFestivo(), ValDescanso(), ValHoraFijas() As Double
                    Dim OrdDPosSubs, OrdDTot, OrdDAcum, OrdDAcumEx As Double
                    Dim FDAcum, FDPosSubs, FDTot, FDAcumEx As Double
                    Dim DDAcum, DDPosSubs, DDTot, DDAcumEx As Double
                    Dim HFPosSubs, HFTot, HFPosSubsF, DExento, DGravado, UMA_Diario, SD, SM, FD5UMA As Double

                    Dim Semana As Integer = 0

                    ' Exento_UMA on concept 10 decides whether the daily unit for the weekly
                    ' exempt room is the UMA or the minimum wage; the same unit applies to every
                    ' week.
                    UMA_Diario = IIf(.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    For Each qHORASEXTRASAux In qHORASEXTRAS
                        ' Reset for each week, so the five-unit room is per week. For example, a
                        ' unit of 100 gives 500 of room, used in turn by doubles, holiday, rest
                        ' day and fixed hours.
                        FD5UMA = UMA_Diario * 5
                        ' HePosSubs carries the exempt amount already granted in the current week
                        ' into each helper and restarts when the week changes. Semana is updated
                        ' only for non-truncated weeks.
                        If qHORASEXTRASAux.Semana <> Semana Then
                            HePosSubs = 0
                        End If

                        ' The raw record count goes to the helpers as their nExentos argument; of
                        ' the helpers called with it, only SUB_DESCANSO_ uses it, as a multiplier
                        ' of its cap.
                        OrdDPosSubs = i
                        OrdHrs = 18
                        HrsMaximas = 6

                        '---------------------------------------------------
                        'Cap 10: HORAS EXTRAS DOBLES
                        '---------------------------------------------------
                        CapHe = qHORASEXTRASAux.HorasExtraActuales

                        ' The first 18 current overtime hours go to doubles, at most 6 of the rest
                        ' to triples, and whatever remains joins the fixed hours. Example: 27
                        ' hours gives 18 doubles, 6 triples and 3 carried to fixed.
                        Aux = IIf(CapHe > OrdHrs, OrdHrs, CapHe)
                        CapHe = CapHe - Aux
                        CapHe = IIf(CapHe <= 0, 0, CapHe)

                        '---------------------------------------------------
                        'Cap 11: Horas Extras Triples
                        '---------------------------------------------------
                        If qHORASEXTRASAux.IsSemanaTrunca = False Then

                            ' Truncated weeks are skipped whole: no double, triple, holiday,
                            ' rest-day or fixed amounts are computed for them.
                            ValHoraDbl = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Aux, 0, OrdDPosSubs, HePosSubs, .Item("10").Exento_UMA)

                            .Item("10").Cap1 += qHORASEXTRASAux.HorasExtraDobles
                            ' Total takes the gross amount in element 0, and the exempt part in
                            ' element 1 is then limited by the weekly room below.
                            .Item("10").Total += ValHoraDbl(0)
                            HePosSubs = HePosSubs + ValHoraDbl(1)


                            Dim ValExento As Double = ValHoraDbl(1)
                            ' If the exempt part reaches the remaining room, only the room becomes
                            ' exempt and the room is used up. Otherwise the whole exempt part is
                            ' exempt and the room shrinks by it, floored at zero. Gravado is
                            ' cumulative Total minus cumulative Exento, so it includes earlier
                            ' weeks.
                            If ValExento >= FD5UMA Then
                                .Item("EX10").Total += FD5UMA
                                .Item("10").Exento += FD5UMA
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                FD5UMA = 0
                            Else
                                .Item("EX10").Total += ValHoraDbl(1)
                                .Item("10").Exento += ValHoraDbl(1)
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                FD5UMA -= ValHoraDbl(1)
                                FD5UMA = IIf(FD5UMA <= 0, 0, FD5UMA)
                            End If

                            '-----------------------------------------------------------------
                            'FECHA:         23-10-2009
                            'DESCRIPCION:   TRIPLES
                            '-----------------------------------------------------------------
                            Aux = IIf(CapHe > HrsMaximas, HrsMaximas, CapHe)

                            ' Hours beyond the triples stay in CapHe and are paid as fixed hours
                            ' further down.
                            CapHe = CapHe - Aux
                            CapHe = IIf(CapHe <= 0, 0, CapHe)

                            ValHoraTr = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Aux)


                            'Total.
                            .Item("11").Cap1 += qHORASEXTRASAux.HorasExtraTriples
                            ' Triple hours get no exempt part; their full amount, since element 2
                            ' equals element 0, is also added to PGR1.
                            .Item("11").Total += ValHoraTr(0)
                            .Item("PGR1").Total += ValHoraTr(2)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                            '-----------------------------------------------------------------
                            'Festivo
                            '-----------------------------------------------------------------
                            ValFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, qHORASEXTRASAux.FestivoActual, 0, OrdDPosSubs, HePosSubs, .Item("17").Exento_UMA)


                            .Item("17").Cap1 += qHORASEXTRASAux.FestivoActual

                            .Item("17").Total += ValFestivo(0)
                            ' HePosSubs grows with each helper's exempt amount, so later helpers
                            ' in the same week see what has already been granted.
                            HePosSubs = HePosSubs + ValFestivo(1)

                            '---------------------------Festivo------------------------
                            'Sub-Situación 2
                            ValExento = ValFestivo(1)
                            ' Holiday exemption is granted only while room remains. With no room,
                            ' or a zero exempt part, only Gravado is refreshed and the holiday
                            ' amount stays fully taxable.
                            If ValExento >= FD5UMA And FD5UMA > 0 Then
                                .Item("EX17").Total += FD5UMA
                                .Item("17").Exento += FD5UMA
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                FD5UMA = 0
                            ElseIf ValExento > 0 And FD5UMA > 0 And (ValExento < FD5UMA) Then

                                .Item("EX17").Total += ValFestivo(1)
                                .Item("17").Exento += ValFestivo(1)
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                FD5UMA -= ValFestivo(1)
                                FD5UMA = IIf(FD5UMA <= 0, 0, FD5UMA)

                            ElseIf .Item("17").Total <> 0 And ValExento > 0 Then

                                .Item("EX17").Total += 0
                                .Item("17").Exento += 0
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            End If

                            ' Rest-day pay uses concept 18's own UMA flag but shares the same
                            ' weekly room as the other concepts.
                            ValDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, qHORASEXTRASAux.DescansoActuales, 0, OrdDPosSubs, HePosSubs, .Item("18").Exento_UMA)

                            .Item("18").Cap1 += qHORASEXTRASAux.DescansoActuales

                            .Item("18").Total += ValDescanso(0)
                            HePosSubs = HePosSubs + ValDescanso(1)

                            '---------------------------Descanso 1------------------------
                            'Sub-Situación 2
                            ValExento = ValDescanso(1)
                            ' Same three-way split against the room as the holiday block, writing
                            ' to concept 18 and EX18.
                            If ValExento >= FD5UMA And FD5UMA > 0 Then
                                .Item("EX18").Total += FD5UMA
                                .Item("18").Exento += FD5UMA
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                FD5UMA = 0
                            ElseIf ValExento > 0 And FD5UMA > 0 And (ValExento < FD5UMA) Then

                                .Item("EX18").Total += ValDescanso(1)
                                .Item("18").Exento += ValDescanso(1)
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                FD5UMA -= ValDescanso(1)
                                FD5UMA = IIf(FD5UMA <= 0, 0, FD5UMA)

                            ' When this week's descanso has an amount but its exempt part is
                            ' zero while room remains, this branch still zeroes the remaining
                            ' weekly room, so fijas gets no exempt part that week.
                            ElseIf ValDescanso(0) <> 0 And ValExento >= 0 Then

                                .Item("EX18").Total += 0
                                .Item("18").Exento += 0
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                FD5UMA = 0
                            End If

                            '-----------------------------------------------------------------
                            'FECHA:         23-10-2009
                            'DESCRIPCION:   FIJAS
                            '-----------------------------------------------------------------
                            CapHe += qHORASEXTRASAux.HorasExtra_fijas
                            ' Fixed hours are the overtime left after doubles and triples plus the
                            ' week's HorasExtra_fijas. Their exempt part is counted in EX10
                            ' together with concept 10.
                            ValHoraFijas = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, CapHe, 0, OrdDPosSubs, HePosSubs, .Item("10C").Exento_UMA)

                            .Item("10C").Cap1 += CapHe

                            .Item("10C").Total += ValHoraFijas(0)
                            HePosSubs = HePosSubs + ValHoraFijas(1)

                            '---------------------------Fijas------------------------
                            ValExento = ValHoraFijas(1)
                            ' When a fixed amount exists but no room is left or its exempt part is
                            ' zero, the last branch keeps it fully taxable and closes the week's
                            ' room.
                            If ValExento >= FD5UMA And FD5UMA > 0 Then
                                .Item("EX10").Total += FD5UMA
                                .Item("10C").Exento += FD5UMA
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                FD5UMA = 0

                            ElseIf ValExento > 0 And FD5UMA > 0 And (ValExento < FD5UMA) Then

                                .Item("EX10").Total += ValHoraFijas(1)
                                .Item("10C").Exento += ValHoraFijas(1)
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                FD5UMA -= ValDescanso(1)
                                FD5UMA = IIf(FD5UMA <= 0, 0, FD5UMA)

                            ElseIf .Item("10C").Total <> 0 And ValExento >= 0 Then

                                .Item("EX10").Total += 0
                                .Item("10C").Exento += 0
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                FD5UMA = 0
                            End If

                            ' Only processed weeks update Semana, which the HePosSubs reset check
                            ' at the top of the loop compares against.
                            Semana = qHORASEXTRASAux.Semana

                        End If 'qHORASEXTRASAux.IsSemanaTrunca = False
                    Next qHORASEXTRASAux

                    ' EXEN gets the cumulative exempt totals of the three families. It is added
                    ' to, not assigned, so any earlier value in EXEN is kept.
                    .Item("EXEN").Total += .Item("EX10").Total
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total
                End With

            Catch ex As Exception
                ' The error is shown to the user and not propagated, so the caller gets no failure
                ' signal.
                MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
            End Try
        End If

    End Function

    ''' <summary>
    ''' Returns a five-element array: element 0 is gross double-time pay, 1 the exempt part, 2 the
    ''' taxable part, and 3 the exempt amount accumulated for the week including this one; element 4
    ''' stays zero. All elements are zero when Horas is not positive. MontoAnterior and nExentos do
    ''' not affect the result.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        'Ordinarias
        Dim Retorno(4) As Double
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim Dias, MontoOtro, FactorSimple As Double

            If Horas > 0 Then
                Dim UMA_Diario As Double = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' The cap is ten units when the period category starts with "Q" and five units
                ' otherwise.
                Dim Lunes As Double = IIf(Mid(PERIODO.Categoria, 1, 1) = "Q", 10, 5)
                FactorSimple = UMA_Diario * Lunes


                'Caso Lunes 
                Retorno(0) = (TRABAJADOR.SueldoDiario / 8 * 2) * Horas
                ' The hourly rate is the daily wage divided by 8, paid double; for example, a
                ' daily wage of 400 and 3 hours give 400/8*2*3 = 300. A worker at or below the
                ' minimum wage gets the whole amount exempt; otherwise half is exempt up to the
                ' cap and the rest is taxable.
                If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Retorno(1) = Retorno(0)
                    Retorno(3) = Retorno(0)
                ElseIf Retorno(0) / 2 <= FactorSimple Then
                    Retorno(1) = Retorno(0) / 2
                    Retorno(2) = Retorno(0) / 2
                    Retorno(3) = Retorno(0) / 2
                Else
                    ' Example: with a cap of 500 and a gross of 1,400, half (700) exceeds the cap,
                    ' so 500 is exempt and 900 taxable.
                    Retorno(1) = FactorSimple
                    Retorno(2) = Retorno(0) - FactorSimple
                    Retorno(3) = FactorSimple
                End If

                '---------------------------Prima Dominical------------------------
                'Sub-Situación 1
                If AcumEx + Retorno(3) > FactorSimple Then
                    ' When the exempt amount already granted this week (AcumEx) plus this one
                    ' passes the cap, the exempt part is cut to the room left, floored at zero,
                    ' and element 3 is set to the cap. Example: cap 500, AcumEx 300 and exempt 250
                    ' give an exempt part of 200. The caller derives taxable amounts from totals,
                    ' not from element 2.
                    Retorno(1) = FactorSimple - AcumEx
                    If Retorno(1) < 0 Then
                        Retorno(1) = 0
                    End If
                    Retorno(3) = FactorSimple
                Else
                    Retorno(3) = (AcumEx) + Retorno(3)
                End If

            End If

            ' On an exception the message is shown and execution falls through, so the function
            ' returns Nothing and a caller that indexes the result fails in its own handler.
            Return Retorno
        Catch ex As Exception
            MessageBox.Show(("SUB_HORAS_EXTRAS_DOBLES_ : " + ex.Message))
        End Try

    End Function

    ''' <summary>
    ''' Returns a four-element array whose element 0 is triple-time pay (daily wage / 8 * 3 per
    ''' hour) and element 2 the same amount, with no exempt part; all elements are zero when Horas
    ''' is not positive.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        'Ordinarias
        Dim Retorno(3) As Double
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            If Horas > 0 Then

                Retorno(0) = (TRABAJADOR.SueldoDiario / 8 * 3) * Horas
                Retorno(2) = Retorno(0)
                Retorno(2) = Retorno(0)

            End If
            Return Retorno

        Catch ex As Exception
            MessageBox.Show(("SUB_HORAS_EXTRAS_TRIPLES_ : " + ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Holiday-worked pay at twice the daily wage per day, in the same array layout as the doubles
    ''' helper. The incoming nExentos is replaced by the day count rounded up, which scales the
    ''' five-unit cap.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim Retorno(4) As Double
        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim FDAcum, FDPosSubs, Aux1, SD, FD5UMA, uma, SM As Double

            If Dias > 0 Then


                uma = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Fractional days round up: 1.5 days gives 2 exempt days and a cap of ten units,
                ' while 2.0 days gives 2. The truncation goes through Decimal.
                nExentos = IIf(Dias - Convert.ToDouble(Math.Truncate(CDec(Dias))) > 0, Math.Truncate(CDec(Dias)) + 1, Math.Truncate(CDec(Dias))) '<--- Indica la cantidad de días exentos
                FD5UMA = uma * 5 * nExentos

                Retorno(0) = (TRABAJADOR.SueldoDiario * 2) * Dias

                ' Example: a daily wage of 600, 1 day and a unit of 100 give a gross of 1,200. Its
                ' half (600) is above the cap of 500, so 500 is exempt and 700 taxable.
                If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Retorno(1) = Retorno(0)
                    Retorno(3) = Retorno(0)
                ElseIf Retorno(0) / 2 <= FD5UMA Then
                    Retorno(1) = Retorno(0) / 2
                    Retorno(2) = Retorno(0) / 2
                    Retorno(3) = Retorno(0) / 2
                Else
                    Retorno(1) = FD5UMA
                    Retorno(2) = Retorno(0) - FD5UMA
                    Retorno(3) = FD5UMA
                End If

                '---------------------------Prima Dominical------------------------
                If AcumEx + Retorno(3) > FD5UMA Then
                    ' The weekly accumulation check works the same way as in the doubles helper,
                    ' against the day-scaled cap.
                    Retorno(1) = FD5UMA - AcumEx
                    If Retorno(1) < 0 Then Retorno(1) = 0
                    Retorno(3) = FD5UMA
                Else
                    Retorno(3) = (AcumEx) + Retorno(3)
                End If

            End If

            Return Retorno

        Catch ex As Exception
            MessageBox.Show(("SUB_FESTIVO_ : " + ex.Message))
        End Try


    End Function

    ''' <summary>
    ''' Rest-day pay at twice the daily wage per day, split like the holiday helper. Here, however,
    ''' the cap is five units times nExentos as received, so with nExentos at zero the cap is zero
    ''' and, above the minimum wage, nothing is exempt.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim Retorno(4) As Double
        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim FDAcum, FDPosSubs, Aux1, SD, DD5UMA, FD5UMA, uma, SM As Double

            If Dias > 0 Then

                uma = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Example: called from p_10_HORAS_EXTRAS_ with four raw records and a unit of 100,
                ' the cap is 100*5*4 = 2,000.
                FD5UMA = uma * 5 * nExentos

                Retorno(0) = (TRABAJADOR.SueldoDiario * 2) * Dias

                If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Retorno(1) = Retorno(0)
                    Retorno(3) = Retorno(0)
                ElseIf Retorno(0) / 2 <= FD5UMA Then
                    Retorno(1) = Retorno(0) / 2
                    Retorno(2) = Retorno(0) / 2
                    Retorno(3) = Retorno(0) / 2
                Else
                    Retorno(1) = FD5UMA
                    Retorno(2) = Retorno(0) - FD5UMA
                    Retorno(3) = FD5UMA
                End If

                '---------------------------Prima Dominical------------------------
                If AcumEx + Retorno(3) > FD5UMA Then
                    ' When the week's earlier exemptions plus this one exceed the cap, only the
                    ' remainder is exempt, floored at zero.
                    Retorno(1) = FD5UMA - AcumEx
                    If Retorno(1) < 0 Then
                        Retorno(1) = 0
                    End If
                    Retorno(3) = FD5UMA
                Else
                    Retorno(3) = (AcumEx) + Retorno(3)
                End If

            End If

            Return Retorno
        Catch ex As Exception
            MessageBox.Show(("SUB_DESCANSO_ : " + ex.Message))
        End Try

    End Function


    ''' <summary>
    ''' Fixed overtime pay at the daily wage divided by 7, doubled, per hour. Exempt and taxable
    ''' parts are split like the doubles helper with a five-unit cap, but AcumEx is ignored, so
    ''' element 3 holds only this amount's exempt part.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim Retorno(4) As Double
        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim Dias, MontoOtro, FactorSimple As Double

            If Horas > 0 Then


                Dim UMA_Diario As Double = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                FactorSimple = UMA_Diario * 5

                ' Example: a daily wage of 700 and 3 hours give 700/7*2*3 = 600; above the minimum
                ' wage, half (300) is exempt if it is within the cap.
                Retorno(0) = ((TRABAJADOR.SueldoDiario / 7) * 2) * Horas
                If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Retorno(1) = Retorno(0)
                    Retorno(3) = Retorno(0)
                ElseIf Retorno(0) / 2 <= FactorSimple Then
                    Retorno(1) = Retorno(0) / 2
                    Retorno(2) = Retorno(0) / 2
                    Retorno(3) = Retorno(0) / 2
                Else
                    Retorno(1) = FactorSimple
                    Retorno(2) = Retorno(0) - FactorSimple
                    Retorno(3) = FactorSimple
                End If

            End If
            Return Retorno

        Catch ex As Exception
            MessageBox.Show(("SUB_HORAS_EXTRAS_FIJAS_P_ : " + ex.Message))
        End Try

    End Function

    ''' <summary>
    ''' Triple-time pay for hours captured directly in concept 11A's Cap1. When the concept is not
    ''' captured, Total is left as it stands. Only mTRABAJADOR and mCONCEPTOS are used.
    ''' </summary>
    Public Function p_11A_HorasTriplesCapturadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

                If .Item("11A").Capturado = True Then

                    ' Example: a daily wage of 400 and a Cap1 of 2 hours give 400/8*3*2 = 300.
                    .Item("11A").Total = (TRABAJADOR.SueldoDiario / 8 * 3) * .Item("11A").Cap1

                End If

                ' Concept 11A is always fully taxable.
                .Item("11A").Exento = 0
                .Item("11A").Gravado = .Item("11A").Total
            End With

        Catch ex As Exception
            MessageBox.Show(("p_11A_HorasTriplesCapturadas : " + ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Double shifts. When captured, Cap1 is a count paid at twice the daily wage; failing that,
    ''' Cap2 is taken as an amount, and otherwise the total is zero. Example: Cap1 of 2 and a daily
    ''' wage of 400 give 1,600. The result is fully taxable.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '-----------------------------------------------------------------
        'FECHA: 23/OCTUBRE/2009
        'DESCRIPCION: Turnos Dobles
        '-----------------------------------------------------------------
        Try

            With mCONCEPTOS
                If .Item("15").Capturado = True Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    ElseIf .Item("15").Cap2 <> 0 Then
                        .Item("15").Total = .Item("15").Cap2
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    ' When not captured, only Cap1 is used and Cap2 is ignored.
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If

                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With

        Catch ex As Exception
            MessageBox.Show(("p_15_TURNOS_DOBLES_ : " + ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Copies the captured amount from Cap1 into Total; when not captured, the existing Total is
    ''' kept. There is no exempt part.
    ''' </summary>
    Public Function p_15B_Tarjeta_One_Card_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '-----------------------------------------------------------------
        'FECHA: 19-10-2012
        'DESCRIPCION: Tarjeta_One_Card_
        '-----------------------------------------------------------------
        Try

            With mCONCEPTOS
                If .Item("15B").Capturado = True Then
                    .Item("15B").Total = .Item("15B").Cap1
                End If


                .Item("15B").Exento = 0
                .Item("15B").Gravado = .Item("15B").Total - .Item("15B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show(("p_15B_Tarjeta_One_Card_ : " + ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as concept 15B, applied to concept 15C.
    ''' </summary>
    Public Function p_15C_Beneficios_Sociales_Sindicales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '-----------------------------------------------------------------
        'FECHA: 19-10-2012
        'DESCRIPCION: Beneficios_Sociales_Sindicales_
        '-----------------------------------------------------------------
        Try

            With mCONCEPTOS
                If .Item("15C").Capturado = True Then
                    .Item("15C").Total = .Item("15C").Cap1
                End If


                .Item("15C").Exento = 0
                .Item("15C").Gravado = .Item("15C").Total - .Item("15C").Exento
            End With

        Catch ex As Exception
            MessageBox.Show(("p_15C_Beneficios_Sociales_Sindicales_ : " + ex.Message))
        End Try
    End Function


    ''' <summary>
    ''' Standalone holiday-worked calculation: Total is Cap1 days at twice the daily wage plus the
    ''' Cap2 amount, with half of it exempt up to a cap. Total, Exento and EX17 are overwritten
    ''' here, while the weekly path in p_10_HORAS_EXTRAS_ adds to them.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                ' The unit follows AplicaUma equal to "SI", not the Exento_UMA flag used by
                ' p_10_HORAS_EXTRAS_.
                Dim UMA_Diario As Double = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                '-----------------------------
                'Total
                '--------------------
                .Item("17").Total = (.Item("17").Cap1 * TRABAJADOR.SueldoDiario * 2) + .Item("17").Cap2
                ' PGR1 is accumulated, not assigned.
                .Item("PGR1").Total += .Item("17").Total
                .Item("17").Exento = 0
                ' Fewer than two days, including fractions such as 1.5, cap the exempt half at
                ' five units; two or more days cap it at ten. Example: 1 day, a wage of 600 and a
                ' unit of 100 give a total of 1,200; half (600) exceeds 500, so 500 is exempt and
                ' 700 taxable.
                If .Item("17").Cap1 < 2 Then
                    If (.Item("17").Total / 2) > UMA_Diario * 5 Then
                        .Item("17").Exento = UMA_Diario * 5
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
                    End If
                Else
                    If .Item("17").Total / 2 > UMA_Diario * 10 Then
                        .Item("17").Exento = UMA_Diario * 10
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
                    End If
                End If
                ' EX17 is assigned this concept's exempt amount, replacing any earlier value.
                .Item("EX17").Total = .Item("17").Exento
                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
            End With

        Catch ex As Exception
            MessageBox.Show(("p_17_DESCANSO_ : " + ex.Message))
        End Try

    End Function

End Class
