' Computes perception concepts 05 through 11 of a payroll run for one worker, writing Total, Cap1,
' Exento and Gravado into the shared concept collection keyed by concept code. Each public method
' first honours a captured value (Capturado with Cap1). Otherwise it derives the amount from the
' worker's daily wage, the period dates or the global UMA and minimum-wage parameters in
' gPARAMS02. Several methods add into the accumulators PGR1, PGR2 and EXEN without resetting them,
' so those must be zeroed before the run and each method called once per worker. The overtime
' method merges time records per week and feeds them to the private double, triple and fixed-hour
' helpers, whose arrays it splits into exempt and taxable parts.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO

Partial Public Class CLS_CRYSTAL_SFO
    Implements I_FORMULARIO

#Region "PROPIEDADES"

    ''' <summary>
    ''' Pending-days pay (concept 05), with its day count kept in DPEND. A captured DPEND day count
    ''' wins over a captured 05 amount, and both win over the automatic count, which only runs when
    ''' Operacion is "N". Both totals are cleared first, so a captured concept with Cap1 = 0 ends at
    ''' zero.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            With mCONCEPTOS
                .Item("DPEND").Total = 0
                .Item("05").Total = 0
                ' Captured days are priced at the daily wage: 4 days at SueldoDiario 250 give
                ' 05.Total = 1000, with 05.Cap1 = 4.
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ' Here Cap1 is taken as a ready amount, not as days, and 05.Cap1 keeps the
                ' captured value.
                ElseIf .Item("05").Capturado Then
                    If .Item("05").Cap1 <> 0 Then
                        .Item("05").Total = .Item("05").Cap1
                    End If
                ElseIf Operacion.Trim = "N" Then
                    ' Automatic case: nothing was paid in the previous period, and the last
                    ' movement is A or R and falls inside the previous period. The days from that
                    ' movement to the start of the current period are paid. Example: a movement on
                    ' the 10th and a period starting the 16th give 6 days, which at SueldoDiario
                    ' 300 come to 1800.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            ' A movement dated after the period start yields a negative
                            ' difference, which is clamped to zero days.
                            If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then
                        ' With no last movement recorded, the hiring date takes the movement
                        ' date's place, with the same previous-period window and the same pricing.
                        If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)
                            If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                End If
                ' Pending-days pay is treated as fully taxable.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 06: a captured Cap1 replaces the total; otherwise whatever Total already holds is
    ''' kept, since nothing resets it here. The whole amount is exempt.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("06").Capturado Then
                    .Item("06").Total = .Item("06").Cap1
                End If
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 07: a captured Cap1 replaces the total, otherwise the existing Total stands. The
    ''' amount is added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1
                End If
                ' PGR1 is only ever added to, so calling this twice for the same worker counts 07
                ' twice.
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same scheme as concept 07, for concept 08: a captured amount or the existing total, added to
    ''' PGR1 and fully taxable.
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("08").Capturado Then
                    .Item("08").Total = .Item("08").Cap1
                End If
                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 08A is cleared at the start, so it stays zero unless it is captured or derived. The
    ''' result is added to PGR2 and is fully taxable.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                .Item("08A").Total = 0
                ' Loads the worker's basic kardex before the concept is evaluated; nothing in this
                ' method reads from it directly.
                mTRABAJADOR.LoadKardexBasico()

                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    Dim imp_8 As Double
                    ' The reference amount is sixteen days of either the daily UMA (AplicaUma =
                    ' "SI") or the daily minimum wage. Example: a base of 100 gives 1600.
                    imp_8 = CDbl(IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 16
                    ' Concept 31 must already be computed for this worker, so its method has to
                    ' run first; when its total is zero, 08A stays zero. With 31.Total = 1000 and
                    ' the 1600 above, 08A is 600.
                    If .Item("31").Total <> 0 Then

                        .Item("08A").Total = imp_8 - .Item("31").Total
                    End If

                End If

                .Item("PGR2").Total += .Item("08A").Total

                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento


            End With
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes overtime and related pay (concepts 10, 11, 17, 18 and 10C) from the worker's time
    ''' records. A first pass merges consecutive records that share a week number. A second pass
    ''' splits each week into double and triple hours and prices holiday, rest-day and fixed hours
    ''' through the helpers. Each week's exemption cap is drawn down across these concepts in that
    ''' order. Only the 10, EX10 and 11 totals are cleared here; the other concepts and every Cap1
    ''' are accumulated with +=.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' A missing collection leaves every concept untouched, including the resets below.
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Try
            Dim mPer As CLS_PERIODO = mPERIODO
            With mCONCEPTOS
                .Item("10").Total = 0
                .Item("EX10").Total = 0
                .Item("11").Total = 0

                Dim aHorasExtrasDobles As Double()
                Dim aHorasExtrasTriples As Double()
                Dim aDescansoTrab As Double()
                Dim aFestivoTrab As Double()
                Dim aHorasExFijas As Double()
                Dim nExentos As Double
                Dim tmpHrsExtras As CLS_TIEMPoEXTRA
                Dim MontoAnteriorx As Double = 0
                Dim lHrsExtras As New CLS_TIEMPoEXTRA_COLLECTION
                Dim Semana As Integer
                Dim nTopeExento As Integer
                Dim _montoExento As Double
                Dim _MontoGravable As Double
                Dim _cSemana As Integer

                _cSemana = 0
                ' Records must arrive grouped by week, because only consecutive records with the
                ' same Semana are summed into one entry keyed by the week number as text. _cSemana
                ' counts input records, not weeks, and is passed to the helpers as nExentos.
                For Each item As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                    _cSemana += 1
                    If item.Semana <> Semana Then
                        tmpHrsExtras = New CLS_TIEMPoEXTRA
                        tmpHrsExtras.ClaveConcepto = item.Semana.ToString
                    Else
                        tmpHrsExtras = lHrsExtras.Item(item.Semana.ToString)
                    End If
                    tmpHrsExtras.DescansoActuales += item.DescansoActuales
                    tmpHrsExtras.DescansoAnteriores += item.DescansoAnteriores
                    tmpHrsExtras.DescansoTotal += item.DescansoTotal

                    tmpHrsExtras.FestivoActual += item.FestivoActual
                    tmpHrsExtras.FestivoAnteriores += item.FestivoAnteriores
                    tmpHrsExtras.FestivoTotal += item.FestivoTotal

                    tmpHrsExtras.HorasExtraActuales += item.HorasExtraActuales
                    tmpHrsExtras.HorasExtraAnteriores += item.HorasExtraAnteriores
                    tmpHrsExtras.HorasExtraTotales += item.HorasExtraTotales

                    tmpHrsExtras.HorasExtra_fijas += item.HorasExtra_fijas
                    ' A week counts as truncated if any of its merged records is truncated.
                    tmpHrsExtras.IsSemanaTrunca = tmpHrsExtras.IsSemanaTrunca Or item.IsSemanaTrunca

                    tmpHrsExtras.ClavePeriodo = item.ClavePeriodo
                    tmpHrsExtras.Semana = item.Semana
                    If item.Semana <> Semana Then
                        lHrsExtras.Add(tmpHrsExtras)
                    End If
                    Semana = item.Semana
                Next

                Semana = 0

                Dim _monto As Double
                ' This is the base for the weekly exemption cap. Concept 10's Exento_UMA flag
                ' chooses it, and it is used for every concept below.
                _monto = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim _factorExento As Integer
                For Each item As CLS_TIEMPoEXTRA In lHrsExtras
                    ' The cap is rebuilt for each week: 10 times the base when the period category
                    ' starts with "Q", 5 times otherwise. With a base of 100, a non-Q period gets
                    ' a cap of 500 per week.
                    _factorExento = IIf(Mid(mPer.Categoria, 1, 1) = "Q", 10, 5)
                    _montoExento = _monto * _factorExento
                    ' MontoAnteriorx carries the exempt amount built up within the same week
                    ' across helper calls, and restarts at zero when the week changes.
                    If item.Semana <> Semana Then MontoAnteriorx = 0.0
                    nExentos = _cSemana
                    ' Current hours up to the limit (18 for "Q" categories, 9 otherwise) are paid
                    ' double and the excess triple. Example: 12 hours in a non-Q period give 9
                    ' double and 3 triple; in a Q period all 12 are double.
                    nTopeExento = IIf(Mid(mPer.Categoria, 1, 1) = "Q", 18, 9)
                    item.HorasExtraDobles += IIf(item.HorasExtraActuales >= nTopeExento, nTopeExento, item.HorasExtraActuales)
                    item.HorasExtraTriples += IIf(item.HorasExtraActuales >= nTopeExento, item.HorasExtraActuales - nTopeExento, 0)


                    ' The flag read here belongs to the current week's group built by the
                    ' merge loop.
                    If item.IsSemanaTrunca = False Then
                        ' The helper returns the amount in (0), the candidate exempt part in (1),
                        ' the taxable part in (2) and the week's running exempt sum in (3).
                        aHorasExtrasDobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, item.HorasExtraDobles, 0, nExentos, MontoAnteriorx, .Item("10").Exento_UMA)
                        .Item("10").Cap1 += item.HorasExtraDobles
                        .Item("10").Total += aHorasExtrasDobles(0)

                        MontoAnteriorx += aHorasExtrasDobles(3)
                        _MontoGravable = aHorasExtrasDobles(1)
                        ' When the candidate exempt part reaches the remaining cap, the whole
                        ' remaining cap is booked as exempt and nothing is left for the week's
                        ' later concepts. Otherwise the candidate is exempt, its taxable part goes
                        ' to PGR1, and the cap shrinks by the exempt part but never below zero.
                        If _MontoGravable >= _montoExento Then
                            .Item("EX10").Total += _montoExento
                            .Item("10").Exento += _montoExento
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            _montoExento = 0
                        Else
                            .Item("EX10").Total += aHorasExtrasDobles(1)
                            .Item("PGR1").Total += aHorasExtrasDobles(2)
                            .Item("10").Exento += aHorasExtrasDobles(1)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            _montoExento = _montoExento - aHorasExtrasDobles(1)
                            _montoExento = IIf(_montoExento <= 0, 0, _montoExento)
                        End If

                        ' Triple hours have no exemption: their whole amount is taxable and is
                        ' added to PGR1.
                        aHorasExtrasTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, item.HorasExtraTriples)
                        .Item("11").Cap1 += item.HorasExtraTriples
                        .Item("11").Total += aHorasExtrasTriples(0)

                        .Item("PGR1").Total += aHorasExtrasTriples(2)
                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                        ' Holiday work (17) draws on what the double hours left of the cap, with
                        ' the helper's (1) as the candidate exempt part.
                        aFestivoTrab = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, item.FestivoActual, 0, nExentos, MontoAnteriorx, .Item("17").Exento_UMA)
                        .Item("17").Cap1 += item.FestivoActual
                        .Item("17").Total += aFestivoTrab(0)

                        MontoAnteriorx += aFestivoTrab(3)
                        _MontoGravable = aFestivoTrab(1)
                        ' This branch runs when the candidate reaches the remaining cap, or when
                        ' cap remains and there are holiday hours and pay. With cap left, the
                        ' exempt part is the smaller of the candidate and the remaining cap, and
                        ' the cap is then used up. Example: a candidate of 300 with 200 left books
                        ' 200 as exempt.
                        If _MontoGravable >= _montoExento Or (_montoExento > 0 And .Item("17").Total <> 0 And item.FestivoActual > 0) Then
                            If _montoExento > 0 Then
                                .Item("EX17").Total += Math.Min(aFestivoTrab(1), _montoExento)
                                .Item("17").Exento += Math.Min(aFestivoTrab(1), _montoExento)
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                _montoExento = 0
                            ElseIf (.Item("17").Total <> 0 And _MontoGravable > 0) Then
                                .Item("EX17").Total += 0
                                .Item("17").Exento += 0
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                _montoExento = 0
                            End If
                        Else
                            ' A candidate below the remaining cap is exempt in full and reduces
                            ' the cap.
                            If _MontoGravable <> 0 Then
                                .Item("EX17").Total += _MontoGravable
                                .Item("17").Exento += _MontoGravable
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                _montoExento = _montoExento - _MontoGravable
                                _montoExento = IIf(_montoExento <= 0, 0, _montoExento)
                            ElseIf (.Item("17").Total <> 0 And _MontoGravable > 0) Then
                                .Item("EX17").Total += 0
                                .Item("17").Exento += 0
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                _montoExento = 0
                            End If
                        End If

                        ' Rest-day work (18) is tested with the helper's (3) entry, but when that
                        ' value is below the remaining cap the amount booked as exempt is (1).
                        aDescansoTrab = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, item.DescansoActuales, 0, nExentos, MontoAnteriorx, .Item("18").Exento_UMA)
                        .Item("18").Cap1 += item.DescansoActuales
                        .Item("18").Total += aDescansoTrab(0)

                        MontoAnteriorx += aDescansoTrab(3)
                        _MontoGravable = aDescansoTrab(3)

                        ' Reaching the remaining cap exempts the whole remainder. A smaller value
                        ' exempts the candidate and shrinks the cap. Otherwise the cap is closed
                        ' for the week.
                        If _MontoGravable >= _montoExento And _montoExento > 0 Then
                            .Item("EX18").Total += _montoExento
                            .Item("18").Exento += _montoExento
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            _montoExento = 0
                        ElseIf _MontoGravable > 0 And _montoExento > 0 And _MontoGravable < _montoExento Then
                            .Item("EX18").Total += aDescansoTrab(1)
                            .Item("18").Exento += aDescansoTrab(1)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            _montoExento = _montoExento - aDescansoTrab(1)
                            _montoExento = IIf(_montoExento <= 0, 0, _montoExento)
                        ElseIf .Item("18").Total <> 0 And _MontoGravable >= 0 Then
                            .Item("EX18").Total += 0
                            .Item("18").Exento += 0
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            _montoExento = 0
                        End If

                        ' Fixed overtime (10C) takes the last share of the week's cap, and its
                        ' exempt part goes into EX10 alongside the double hours.
                        aHorasExFijas = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, item.HorasExtra_fijas, 0, nExentos, MontoAnteriorx, .Item("10C").Exento_UMA)
                        .Item("10C").Cap1 += item.HorasExtra_fijas
                        .Item("10C").Total += aHorasExFijas(0)

                        MontoAnteriorx += aHorasExFijas(1)
                        _MontoGravable = aHorasExFijas(1)

                        If _MontoGravable >= _montoExento And _montoExento > 0 Then
                            .Item("EX10").Total += _montoExento
                            .Item("10C").Exento += _montoExento
                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                            _montoExento = 0
                        ElseIf _MontoGravable > 0 And _montoExento > 0 And _MontoGravable < _montoExento Then
                            .Item("EX10").Total += aHorasExFijas(1)
                            .Item("10C").Exento += aHorasExFijas(1)
                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                            _montoExento = _montoExento - aHorasExFijas(1)
                            _montoExento = IIf(_montoExento <= 0, 0, _montoExento)
                        ElseIf .Item("10C").Total <> 0 And _MontoGravable >= 0 Then
                            .Item("EX10").Total += 0
                            .Item("10C").Exento += 0
                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                            _montoExento = 0
                        End If
                        ' The week marker advances only for weeks that were processed; a truncated
                        ' week leaves it where it was.
                        Semana = item.Semana
                    End If
                Next

                ' EXEN is only added to, so it must be cleared before this runs. EX17 and EX18 are
                ' not reset in this method and carry whatever they held before.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total
            End With

        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " + ex.Message)
        End Try
    End Function

#End Region

#Region "PROCEDIMIENTOS PRIVADOS PERSONALIZADOS"

    ''' <summary>
    ''' Prices triple hours at three times the hourly wage, taken as SueldoDiario / 8. Example: a
    ''' daily wage of 400 gives 50 per hour, so 3 hours come to 450. Entries (0) and (2) hold the
    ''' amount as fully taxable and (1) and (3) stay zero; with zero or negative hours all four are
    ''' zero.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim mT As CLS_TRABAJADORc
        Dim aHorasEx(3) As Double

        Try

            mT = mTRABAJADOR

            If Horas > 0 Then
                aHorasEx(0) = mT.SueldoDiario / 8 * 3 * Horas
                aHorasEx(2) = aHorasEx(0)
                aHorasEx(2) = aHorasEx(0)
            End If

            ' If anything above throws, the function returns Nothing, and the caller's index
            ' access then fails into the caller's own handler.
            SUB_HORAS_EXTRAS_TRIPLES_01_ = aHorasEx

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices double hours at twice SueldoDiario / 8 per hour and splits the amount against a cap.
    ''' The cap is the UMA or minimum-wage base times 10 for "Q" categories, otherwise 5. Result:
    ''' (0) amount, (1) exempt, (2) taxable, and (3) the week's running exempt sum including AcumEx.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim mT As CLS_TRABAJADORc
        Dim mP As CLS_PERIODO
        Dim Ex3PerUmas As Double
        Dim aHorasEx(4) As Double

        Try

            mT = mTRABAJADOR
            mP = mPERIODO


            If Horas > 0 Then
                Dim SalarioMinimo As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mFactor As Double = IIf(Mid(mP.Categoria, 1, 1) = "Q", 10, 5)

                Ex3PerUmas = SalarioMinimo * mFactor

                aHorasEx(0) = mT.SueldoDiario / 8 * 2 * Horas
                ' A worker at or below the daily minimum wage gets the whole amount exempt,
                ' whichever base ExentoUMA picks for the cap.
                If mT.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    aHorasEx(1) = aHorasEx(0)
                    aHorasEx(3) = aHorasEx(0)
                ElseIf aHorasEx(0) / 2 <= Ex3PerUmas Then
                    ' Above the minimum wage, half the amount is exempt up to the cap. Example: a
                    ' daily wage of 500 and 4 hours give 500. With a base of 100 and factor 5 the
                    ' cap is 500, so 250 is exempt and 250 taxable.
                    aHorasEx(1) = aHorasEx(0) / 2
                    aHorasEx(2) = aHorasEx(0) / 2
                    aHorasEx(3) = aHorasEx(0) / 2
                Else
                    aHorasEx(1) = Ex3PerUmas
                    aHorasEx(2) = aHorasEx(0) - Ex3PerUmas
                    aHorasEx(3) = Ex3PerUmas
                End If

                ' The week's earlier exempt sum AcumEx limits this call. With AcumEx 300 and 250
                ' more, 550 exceeds 500, so the exempt part drops to 200 and the running sum stops
                ' at 500. The taxable part in (2) is left as computed above.
                If AcumEx + aHorasEx(3) > Ex3PerUmas Then
                    aHorasEx(1) = Ex3PerUmas - AcumEx
                    If aHorasEx(1) < 0 Then aHorasEx(1) = 0
                    aHorasEx(3) = Ex3PerUmas
                Else
                    aHorasEx(3) = AcumEx + aHorasEx(3)
                End If
            End If
            SUB_HORAS_EXTRAS_DOBLES_P_ = aHorasEx

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits fixed overtime the same way as the double-hour helper, with three differences: the
    ''' hourly wage is SueldoDiario / 7, the cap factor is always 5, and AcumEx plays no part, so
    ''' (3) is only this call's exempt amount. Example: a daily wage of 350 and 2 hours give 50 per
    ''' hour, doubled, for 200 in total.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim mT As CLS_TRABAJADORc
        Dim Ex3PerUmas As Double
        Dim aHorasEx(4) As Double

        Try

            mT = mTRABAJADOR

            If Horas > 0 Then
                Ex3PerUmas = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5

                aHorasEx(0) = mT.SueldoDiario / 7 * 2 * Horas
                If mT.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    aHorasEx(1) = aHorasEx(0)
                    aHorasEx(3) = aHorasEx(0)
                ElseIf aHorasEx(0) / 2 <= Ex3PerUmas Then
                    aHorasEx(1) = aHorasEx(0) / 2
                    aHorasEx(2) = aHorasEx(0) / 2
                    aHorasEx(3) = aHorasEx(0) / 2
                Else
                    aHorasEx(1) = Ex3PerUmas
                    aHorasEx(2) = aHorasEx(0) - Ex3PerUmas
                    aHorasEx(3) = Ex3PerUmas
                End If
            End If
            SUB_HORAS_EXTRAS_FIJAS_P_ = aHorasEx

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " + ex.Message)
        End Try
    End Function


#End Region



End Class
