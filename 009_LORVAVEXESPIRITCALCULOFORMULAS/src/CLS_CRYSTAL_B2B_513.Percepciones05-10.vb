' Computes one worker's pending days (05), a reimbursement (06), compensations (07, 08, 08A) and
' overtime (10, 11, 17, 18, 10C) as payroll perceptions. Each public method reads and writes
' entries of the shared concept collection, keyed by code. It sets Total from a captured Cap1 or
' from a formula, then splits Total into Exento and Gravado. Several methods add their totals with
' += into the accumulators PGR1, PGR2 or EXEN, so the order and number of calls changes those
' sums. The overtime method groups rows by week and calls private helpers that return amount
' arrays, drawing on one exempt cap per week shared by 10, 17, 18 and 10C.
Imports LORVAVEX.ESPIRIT.MOD_BASICO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_B2B_513 : Implements I_FORMULARIO
    ''' <summary>
    ''' Three cases are checked in priority order. Captured DPEND is a day count, and it wins over a
    ''' captured 05 amount. The captured 05 amount wins over the automatic calculation. The
    ''' automatic calculation runs only when Operacion, trimmed, equals "N".
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            With mCONCEPTOS
                ' Both totals start at zero, so a capture whose Cap1 is zero, or an automatic case
                ' whose dates don't match, leaves 05 at zero. In those cases 05's Cap1 keeps
                ' whatever value it already had.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0

                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        '' SON LOS DIAS PENDIENTES QUE SE CAPTURAN
                        .Item("05").Cap1 = .Item("DPEND").Total
                        ' The day count is copied into 05's Cap1 and paid at the daily wage. For
                        ' example, 3 days at a SueldoDiario of 250 gives 750.
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If

                ' This case is reached only when DPEND is not captured. The captured amount is
                ' used as the total, and 05's Cap1 is not touched.
                ElseIf .Item("05").Capturado Then
                    If .Item("05").Cap1 <> 0 Then
                        .Item("05").Total = .Item("05").Cap1
                        '' SON EL MONTO DE PAGO DE DIAS PENDIENTES QUE SE CAPTURAN
                    End If
                Else
                    If Operacion.Trim = "N" Then
                        ' This case applies to a worker with no perception in the previous period
                        ' whose last movement is "A" or "R". VB's non-short-circuit And/Or
                        ' evaluates every comparison here.
                        If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                            ' The movement date must fall inside the previous period, with both
                            ' ends included.
                            If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                ' DateDiff with DayOfYear counts whole days, the same as Day. For
                                ' example, a movement on the 10th and a current period starting on
                                ' the 16th give 6 pending days.
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                                ' A movement dated after the current period's start gives a
                                ' negative count, which is clamped to zero.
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

                ' Concept 05 is fully taxable in every case: Exento is zero, so Gravado equals
                ' Total, including when Total is zero.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento

            End With
        Catch ex As Exception
            ' Errors are only shown in a message box. Any concept values already written before
            ' the failure stay as they are.
            System.Windows.Forms.MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is not reset here. Without a capture, 06 keeps whatever Total it already held, and the
    ''' whole amount is treated as exempt.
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
            System.Windows.Forms.MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Takes Cap1 when captured; otherwise the existing Total is kept. The amount is fully taxable
    ''' and is also added into PGR1.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1
                End If

                ' PGR1 is added to, not assigned, so each call adds 07's total once more.
                .Item("PGR1").Total += .Item("07").Total

                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same pattern as 07: captured Cap1 or the existing Total, fully taxable, and
    ''' added into PGR1.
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
            System.Windows.Forms.MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is reset first. A captured Cap1 takes priority; otherwise the amount is derived from
    ''' concept 31. The result is fully taxable and goes into PGR2, not PGR1. The worker's kardex is
    ''' loaded before either case runs.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                .Item("08A").Total = 0
                mTRABAJADOR.LoadKardexBasico()
                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    ' The declared wage is 16 times the daily UMA when AplicaUma is "SI", and 16
                    ' times the DF minimum wage otherwise. For example, a base of 100 gives 1600;
                    ' with a 31 total of 1200, 08A becomes 400.
                    Dim SueldoDeclarado As Double = IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 16

                    ' Concept 31 must already be calculated, and 08A stays zero while 31 is zero.
                    ' A 31 total above the declared wage leaves the amount at zero rather than
                    ' negative.
                    If .Item("31").Total <> 0 Then
                        .Item("08A").Total = SueldoDeclarado - .Item("31").Total
                        If .Item("08A").Total < 0 Then .Item("08A").Total = 0
                    End If
                End If

                ' Concept 08A accumulates into PGR2, while the other compensations here accumulate
                ' into PGR1.
                .Item("PGR2").Total += .Item("08A").Total

                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs only when the overtime collection is not Nothing. A first pass merges consecutive rows
    ''' of the same week into one object per week. A second pass splits each full week's hours into
    ''' doubles and triples and prices them. It then consumes a weekly exempt cap in a fixed order:
    ''' 10 doubles, 17 holiday, 18 rest day, 10C fixed hours. At the end, the EX totals are added
    ''' into EXEN.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mConcepto10Doble As Double

        Dim vPeriodo As Double
        Dim sHorasNormales As Integer
        Dim vExento10Doble As Double
        Dim vExento17 As Double
        Dim vExento18 As Double
        Dim vExentoFijas As Double

        Dim mHorasextras As CLS_TIEMPoEXTRA
        Dim mExento As Double

        Dim vMontoAsimilado As Double

        ' Holds the week of the previous row. It starts at zero, and a row whose week differs from
        ' it starts a new week object, so only adjacent rows of one week are merged.
        Dim ClaveAuxSemana As Integer

        Try
            If Not mCONCEPTOSHrs Is Nothing Then
                With mPERIODO
                    With mCONCEPTOS

                        ' Only these three totals are reset here. Cap1, Exento and Gravado of 10
                        ' and 11, and every field of 17, 18, 10C, EX17 and EX18, are added to
                        ' without a reset in this method.
                        .Item("10").Total = 0
                        .Item("EX10").Total = 0

                        .Item("11").Total = 0

                        mExento = 0

                        Dim mHorasextras_AID As New CLS_TIEMPoEXTRA_COLLECTION

                        ' Counts every input row. After the loop it holds the row count that
                        ' becomes vPeriodo.
                        Dim ClaveAux As Integer = 0
                        For Each mIDTX As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                            ClaveAux += 1
                            If mIDTX.Semana <> ClaveAuxSemana Then
                                mHorasextras = New CLS_TIEMPoEXTRA
                                mHorasextras.ClaveConcepto = mIDTX.Semana.ToString
                            Else
                                ' Reuses the week object already added, looked up by the week
                                ' number as a string, which matches the ClaveConcepto set when it
                                ' was created.
                                mHorasextras = mHorasextras_AID(mIDTX.Semana.ToString)
                            End If

                            '' ACUMULA TIEMPO EXTRA POR SEMANA COMPLETA
                            With mHorasextras
                                .DescansoActuales += mIDTX.DescansoActuales
                                .DescansoAnteriores += mIDTX.DescansoAnteriores
                                .DescansoTotal += mIDTX.DescansoTotal

                                .FestivoActual += mIDTX.FestivoActual
                                .FestivoAnteriores += mIDTX.FestivoAnteriores
                                .FestivoTotal += mIDTX.FestivoTotal

                                .HorasExtraActuales += mIDTX.HorasExtraActuales
                                .HorasExtraAnteriores += mIDTX.HorasExtraAnteriores
                                .HorasExtraTotales += mIDTX.HorasExtraTotales

                                .HorasExtra_fijas += mIDTX.HorasExtra_fijas
                                ' A week counts as truncated if any of its rows is truncated.
                                .IsSemanaTrunca = .IsSemanaTrunca Or mIDTX.IsSemanaTrunca

                                .ClavePeriodo = mIDTX.ClavePeriodo
                                .Semana = mIDTX.Semana
                            End With
                            ' Only a newly created week object is added. Later rows of the same
                            ' week change that object through the reference, since CLS_TIEMPoEXTRA
                            ' is a class.
                            If mIDTX.Semana <> ClaveAuxSemana Then mHorasextras_AID.Add(mHorasextras)
                            ClaveAuxSemana = mIDTX.Semana
                        Next

                        ClaveAuxSemana = 0

                        ' The daily base for the cap is the UMA when 10's Exento_UMA is set, and
                        ' the DF minimum wage otherwise.
                        vMontoAsimilado = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        For Each mIDTX As CLS_TIEMPoEXTRA In mHorasextras_AID

                            Dim PerAsimilado As Integer
                            ' The cap is 10 times the base when the period category starts with
                            ' "Q", and 5 times otherwise. It is recomputed for every week, so an
                            ' unused cap never carries over. For example, a base of 100 with "Q"
                            ' gives a cap of 1000.
                            PerAsimilado = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)

                            vExento10Doble = PerAsimilado * vMontoAsimilado

                            ' mExento is the running exempt amount passed to the helpers as
                            ' AcumEx. It restarts when the week differs from the last full week
                            ' processed, because ClaveAuxSemana is updated only at the end of a
                            ' non-truncated week.
                            If mIDTX.Semana <> ClaveAuxSemana Then
                                mExento = 0
                            End If

                            ' Passes the row count from the first pass, which the helpers receive
                            ' as nExentos.
                            vPeriodo = ClaveAux
                            ' The first 36 hours of a week are doubles and the rest are triples.
                            ' For example, 40 hours give 36 doubles and 4 triples; 20 hours give
                            ' 20 doubles and 0 triples.
                            sHorasNormales = 36 '' Horas semana normal

                            '' SEPARA HORAS EXTRAS DOBLES -1
                            mIDTX.HorasExtraDobles += IIf(mIDTX.HorasExtraActuales >= sHorasNormales, sHorasNormales, mIDTX.HorasExtraActuales)
                            '' SEPARA HORAS EXTRAS TRIPLES -A
                            mIDTX.HorasExtraTriples += IIf(mIDTX.HorasExtraActuales >= sHorasNormales, mIDTX.HorasExtraActuales - sHorasNormales, 0)

                            ' In a truncated week the hours are split but nothing is priced,
                            ' exempted or accumulated, and ClaveAuxSemana stays unchanged.
                            If Not mIDTX.IsSemanaTrunca Then

                                '' CALCULA EXENTO DE HRS EXTRAS DOBLES
                                Dim HrsExtras() As Double
                                ''                           mTRABAJADOR,mPERIODO,Horas, MontoAnterior, nExentos, AcumEx, ExentoUMA)
                                HrsExtras = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mIDTX.HorasExtraDobles, 0, vPeriodo, mExento, .Item("10").Exento_UMA)
                                .Item("10").Cap1 += mIDTX.HorasExtraDobles '' CUENTA TRAZ CAP DOBLE
                                .Item("10").Total += HrsExtras(0) ''      CUENTA TRAZ TOTAL
                                mExento += HrsExtras(3) '' NO UBICADO

                                ' The helper array holds the full amount in 0, the exempt part in
                                ' 1, the taxable part in 2 and the running exempt in 3.
                                mConcepto10Doble = HrsExtras(1)

                                ' If the exempt part reaches the cap, only the cap is exempted and
                                ' it is used up. Otherwise the whole exempt part is exempted, the
                                ' taxable part goes to PGR1 and the cap shrinks. For example, a
                                ' cap of 1000 and an exempt part of 600 leave a cap of 400.
                                If mConcepto10Doble >= vExento10Doble Then
                                    .Item("EX10").Total += vExento10Doble
                                    .Item("10").Exento += vExento10Doble
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    vExento10Doble = 0
                                Else
                                    .Item("EX10").Total += HrsExtras(1)
                                    .Item("PGR1").Total += HrsExtras(2)

                                    .Item("10").Exento += HrsExtras(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    vExento10Doble = vExento10Doble - HrsExtras(1)
                                    vExento10Doble = IIf(vExento10Doble <= 0, 0, vExento10Doble)
                                End If

                                '' CALCULA EXENTO DE HRS EXTRAS TRIPLES
                                Dim mConcepto11() As Double
                                ' Triple hours have no exempt part: the helper fills only indexes
                                ' 0 and 2, and Exento of 11 is forced to zero.
                                mConcepto11 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mIDTX.HorasExtraTriples)
                                .Item("11").Cap1 += mIDTX.HorasExtraTriples '' cantidad de horas

                                .Item("11").Total += mConcepto11(0) '' triples

                                ' The full triple amount is added to PGR1.
                                .Item("PGR1").Total += mConcepto11(2)
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                                '' CALCULO TIEMPO EXTRA FESTIVO 17
                                Dim mConcepto17() As Double

                                ' Index 0 is the holiday amount, 1 is the exempt candidate and 3
                                ' is added to the running exempt.
                                mConcepto17 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mIDTX.FestivoActual, 0, vPeriodo, mExento, .Item("17").Exento_UMA)

                                .Item("17").Cap1 += mIDTX.FestivoActual '' Cantidad de horas
                                .Item("17").Total += mConcepto17(0) '' MONTO ASIGNADO AL EXENTO

                                mExento += mConcepto17(3) '' NO UBICADO, MONTO

                                vExento17 = mConcepto17(1)

                                ' And binds tighter than Or. The test is true when the candidate
                                ' is at least the cap, or when the cap is left, 17 has a total and
                                ' there are holiday hours.
                                If vExento17 >= vExento10Doble Or vExento10Doble > 0 And .Item("17").Total <> 0 And mIDTX.FestivoActual > 0 Then

                                    ' While cap remains, the smaller of the candidate and the cap
                                    ' is exempted, and the cap is then set to zero whether or not
                                    ' all of it was used.
                                    If vExento10Doble > 0 Then
                                        .Item("EX17").Total += Math.Min(mConcepto17(1), vExento10Doble)
                                        .Item("17").Exento += Math.Min(mConcepto17(1), vExento10Doble)
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        vExento10Doble = 0
                                    ' Leaves the exempt amount unchanged, recomputes Gravado and
                                    ' zeroes the cap, so nothing later in this week can be
                                    ' exempted.
                                    ElseIf .Item("17").Total <> 0 And vExento17 > 0 Then
                                        .Item("EX17").Total += 0
                                        .Item("17").Exento += 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        vExento10Doble = 0
                                    End If

                                ElseIf vExento17 <> 0 Then
                                    ' Here the candidate is below the cap and the second half of
                                    ' the Or test failed. The full candidate is exempted and taken
                                    ' off the cap, with a floor of zero.
                                    .Item("EX17").Total += vExento17
                                    .Item("17").Exento += vExento17
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    vExento10Doble = vExento10Doble - vExento17
                                    vExento10Doble = IIf(vExento10Doble <= 0, 0, vExento10Doble)
                                ElseIf .Item("17").Total <> 0 And vExento17 > 0 Then
                                    .Item("EX17").Total += 0
                                    .Item("17").Exento += 0
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    vExento10Doble = 0
                                End If

                                '' CALCULO TIEMPO EXTRA DESCANSO 18
                                Dim mConcepto18() As Double

                                ' The rest-day hours are priced the same way, using 18's own UMA
                                ' flag.
                                mConcepto18 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mIDTX.DescansoActuales, 0, vPeriodo, mExento, .Item("18").Exento_UMA)

                                .Item("18").Cap1 += mIDTX.DescansoActuales '' Cantidad de horas
                                .Item("18").Total += mConcepto18(0) '' MONTO ASIGNADO AL EXENTO
                                mExento += mConcepto18(3) '' NO UBICADO, MONTO
                                ' The comparisons use index 3, the running exempt, while the
                                ' partial branch exempts index 1.
                                vExento18 = mConcepto18(3)
                                ' When the running exempt reaches the remaining cap, only what is
                                ' left of the cap is exempted and the cap is used up.
                                If vExento18 >= vExento10Doble And vExento10Doble > 0 Then
                                    .Item("EX18").Total += vExento10Doble
                                    .Item("18").Exento += vExento10Doble
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    vExento10Doble = 0
                                ElseIf vExento18 > 0 And vExento10Doble > 0 And vExento18 < vExento10Doble Then
                                    .Item("EX18").Total += mConcepto18(1)
                                    .Item("18").Exento += mConcepto18(1)
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    vExento10Doble = vExento10Doble - mConcepto18(1)
                                    vExento10Doble = IIf(vExento10Doble <= 0, 0, vExento10Doble)
                                ' This is the no-exemption case: Gravado becomes the whole total
                                ' and the cap is zeroed.
                                ElseIf .Item("18").Total <> 0 And vExento18 >= 0 Then
                                    .Item("EX18").Total += 0
                                    .Item("18").Exento += 0
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    vExento10Doble = 0
                                End If

                                '' CALCULA EXENTO DE HRS EXTRAS FIJAS
                                Dim HrsExtrasFijas() As Double
                                ''                           mTRABAJADOR,mPERIODO,Horas,  MontoAnterior, nExentos,  AcumEx, ExentoUMA)
                                HrsExtrasFijas = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, mIDTX.HorasExtra_fijas, 0, vPeriodo, mExento, .Item("10C").Exento_UMA)
                                .Item("10C").Cap1 += mIDTX.HorasExtra_fijas '' CUENTA TRAZ CAP FIJAS
                                .Item("10C").Total += HrsExtrasFijas(0) ''      CUENTA TRAZ TOTAL
                                ' Unlike the other concepts, the running exempt here grows by the
                                ' exempt part, index 1, not by index 3.
                                mExento += HrsExtrasFijas(1) '' NO UBICADO

                                vExentoFijas = HrsExtrasFijas(1)
                                ' This uses the same three-way cap rule as the rest-day block: use
                                ' up the remainder, exempt a smaller amount and shrink the cap, or
                                ' exempt nothing.
                                If vExentoFijas >= vExento10Doble And vExento10Doble > 0 Then
                                    .Item("EX10").Total += vExento10Doble
                                    .Item("10C").Exento += vExento10Doble
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    vExento10Doble = 0
                                ElseIf vExentoFijas > 0 And vExento10Doble > 0 And vExentoFijas < vExento10Doble Then
                                    .Item("EX10").Total += HrsExtrasFijas(1)
                                    .Item("10C").Exento += HrsExtrasFijas(1)
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    vExento10Doble = vExento10Doble - HrsExtrasFijas(1)
                                    vExento10Doble = IIf(vExento10Doble <= 0, 0, vExento10Doble)
                                ElseIf .Item("10C").Total <> 0 And vExentoFijas >= 0 Then
                                    .Item("EX10").Total += 0
                                    .Item("10C").Exento += 0
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    vExento10Doble = 0
                                End If

                                ' Marks this week as the last fully processed week, which controls
                                ' the mExento reset at the top of the next week.
                                ClaveAuxSemana = mIDTX.Semana

                            End If

                        Next

                        ' EX10 (doubles plus fixed hours), EX17 and EX18 are added into EXEN as
                        ' they stand, and EX17 and EX18 are not reset in this method.
                        .Item("EXEN").Total += .Item("EX10").Total
                        .Item("EXEN").Total += .Item("EX17").Total
                        .Item("EXEN").Total += .Item("EX18").Total

                    End With '' CONCEPTOS
                End With '' PERIODO
            End If '' LAS HORAS DE TIEMPO EXTRA ESTA VACIA
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Prices triple hours at an hourly rate of SueldoDiario/8, times 3. For example, a daily wage
    ''' of 400 and 4 hours give 50 × 3 × 4 = 600, in indexes 0 and 2. Zero or negative hours return
    ''' four zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, Horas As Double) As Double()
        Dim mTRABAJADOR_ As CLS_TRABAJADORc

        Dim mMonto(3) As Double

        Try
            '' SE ASIGNA EL MODELO DEL TRABAJADOR
            mTRABAJADOR_ = mTRABAJADOR

            If Horas > 0 Then
                '' SE ARMA EL TOTAL DE HORAS TRIPLES
                mMonto(0) = (mTRABAJADOR_.SueldoDiario / 8) * 3 * Horas
                mMonto(2) = mMonto(0)
                mMonto(2) = mMonto(0)
            End If '' HORAS MAYOR A 0

            Return mMonto

        Catch ex As Exception
            ' After an error the function ends without a Return, so it yields Nothing, and the
            ' caller's indexing then fails into its own handler.
            System.Windows.Forms.MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices double hours at SueldoDiario/8, times 2, with a cap of 10 or 5 times the base. A wage
    ''' at or below the DF minimum is fully exempt. Otherwise half is exempt up to the cap. For
    ''' example, a wage of 400 and 10 hours give 1000, so 500 is exempt and 500 taxable.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Dim nExen As Double

        Dim mMonto(4) As Double

        Try
            '' SE ASIGNA EL MODELO DEL TRABAJADOR
            mTRABAJADOR_ = mTRABAJADOR
            With mPERIODO
                If Horas > 0 Then

                    Dim PerAsimilado As Double
                    Dim vMontoAsimilado As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    PerAsimilado = IIf(Mid(.Categoria, 1, 1) = "Q", 10, 5)

                    nExen = vMontoAsimilado * PerAsimilado

                    '' SE ARMA EL TOTAL DE HORAS DOBLES
                    mMonto(0) = (mTRABAJADOR_.SueldoDiario / 8) * 2 * Horas
                    '' SE ASIGNA EL TOTAL DE HORAS DOBLES
                    If mTRABAJADOR_.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        mMonto(1) = mMonto(0)
                        mMonto(3) = mMonto(0)
                    ElseIf mMonto(0) / 2 <= nExen Then
                        mMonto(1) = (mMonto(0) / 2)
                        mMonto(2) = (mMonto(0) / 2)
                        mMonto(3) = (mMonto(0) / 2)
                    Else
                        mMonto(1) = nExen
                        mMonto(2) = mMonto(0) - nExen
                        mMonto(3) = (nExen) '' NO UBICADO
                    End If

                    ' Limits the exempt part by the running exempt. For example, an AcumEx of 700,
                    ' a new 500 and a cap of 1000 give 300 exempt and a running total of 1000.
                    ' Index 2 keeps its earlier value.
                    If AcumEx + mMonto(3) > nExen Then
                        mMonto(1) = nExen - AcumEx
                        If mMonto(1) < 0 Then
                            mMonto(1) = 0
                        End If
                        mMonto(3) = nExen
                    Else
                        mMonto(3) = AcumEx + mMonto(3)
                    End If

                End If '' HORAS MAYOR A 0

            End With
            Return mMonto

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices fixed hours at SueldoDiario/7, times 2, with a cap of always 5 times the base. The
    ''' split follows the doubles rule, but the running exempt is not applied. For example, 350 a
    ''' day and 5 hours give 500, so 250 is exempt.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Dim nExen As Double

        Dim mMonto(4) As Double

        Try
            '' SE ASIGNA EL MODELO DEL TRABAJADOR
            mTRABAJADOR_ = mTRABAJADOR

            If Horas > 0 Then

                '' 5 veces la uma
                nExen = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5

                '' SE ARMA EL TOTAL DE HORAS FIJAS
                mMonto(0) = (mTRABAJADOR_.SueldoDiario / 7) * 2 * Horas
                '' SE ASIGNA EL TOTAL DE HORAS FIJAS
                If mTRABAJADOR_.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    mMonto(1) = mMonto(0)
                    mMonto(3) = mMonto(0)
                ElseIf mMonto(0) / 2 <= nExen Then
                    mMonto(1) = (mMonto(0) / 2)
                    mMonto(2) = (mMonto(0) / 2)
                    mMonto(3) = (mMonto(0) / 2)
                Else
                    mMonto(1) = nExen
                    mMonto(2) = mMonto(0) - nExen
                    mMonto(3) = (nExen) '' NO UBICADO
                End If

            End If '' HORAS MAYOR A 0

            Return mMonto

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function

End Class
