' Computes a set of payroll concepts for one worker in one period. Each method writes Total,
' Exento and Gravado into entries of the shared concept collection, which is keyed by concept
' code. Several methods add onto accumulator entries (PGR1, PGR2, EXEN, EX10, EX17, EX18) that
' they never reset, so results depend on the values those entries hold on entry, and each method
' should run once per calculation. p_08A_CompensacionCCT reads concept 31's total, so concept 31
' must be computed first. p_10_HORAS_EXTRAS_ merges time records by week, then splits each whole
' week's double, triple, holiday, rest-day and fixed hours into pay, exempt and taxed parts,
' drawing on one weekly exempt budget and the private helpers below.
Imports System.Windows.Forms
Imports LORVAVEX.BaseDeDatos
Imports LORVAVEX.ESPIRIT.ModuloCalculos
Imports LORVAVEX.ESPIRIT.ModuloCalculosProcnasa
Partial Public Class CLS_PELRELIA_033
    Implements I_FORMULARIO

#Region "CONCEPTO_00[XX]"

#Region "CONCEPTO 05 Dias Pendientes"
    ''' <summary>
    ''' Sets pending days (DPEND) and their pay (05) in priority order: a captured day count, then a
    ''' captured amount, then, for Operacion "N" only, a count derived from dates. For example, a
    ''' movement on the 10th, a period starting on the 16th and a daily salary of 300 give 6 days
    ''' and 1800.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                     ByVal Operacion As String)
        Try
            With mCONCEPTOS

                ' Both totals are reset first, so any path that sets nothing leaves them at 0: a
                ' captured zero, another operation, or a date outside the previous period.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0

                If .Item("DPEND").Capturado Then


                    ' A captured day count of zero leaves both totals at 0; it does not fall
                    ' through to the derived count.
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total

                        .Item("05").Total = (.Item("DPEND").Total * mTRABAJADOR.SueldoDiario)

                    End If

                ' When concept 05 is captured, Cap1 holds an amount rather than days, and it is
                ' copied to Total without multiplying by the salary.
                ElseIf .Item("05").Capturado Then

                    If .Item("05").Cap1 <> 0 Then
                        .Item("05").Total = .Item("05").Cap1
                    End If

                Else


                    If Operacion.Trim = "N" Then

                        ' The count is derived only when the worker had no perceptions in the
                        ' previous period and the last movement, A or R, is dated inside that
                        ' period.
                        If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                            If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                ' DateDiff with DayOfYear counts the calendar days from the
                                ' movement date to the start of the current period. A date after
                                ' the start gives a negative count, which the next line clamps to
                                ' 0.
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = ((.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario)
                            End If

                        ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then

                            ' When no last movement is recorded, the hiring date is used the same
                            ' way, provided it falls inside the previous period.
                            If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then

                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)
                                If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = ((.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario)

                            End If
                        End If

                    End If

                End If

                ' Concept 05 is taxed in full: the exempt part is 0, so Gravado equals Total.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " + ex.Message)
        End Try

    End Function
#End Region

#Region "CONCEPTO 06 Rembolso Infonavit"
    ''' <summary>
    ''' Concept 06 is exempt in full. Total is overwritten only when captured; otherwise it keeps
    ''' whatever value it held on entry, since nothing here resets it.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                'normal
                If .Item("06").Capturado Then .Item("06").Total = .Item("06").Cap1

                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " + ex.Message)
        End Try

    End Function
#End Region

#Region "CONCEPTO 07 Compensacion"
    ''' <summary>
    ''' Copies the captured amount, adds the total onto PGR1 and taxes the whole amount. PGR1 is not
    ''' reset here, so a second call adds the amount again.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                'normal
                If .Item("07").Capturado Then .Item("07").Total = .Item("07").Cap1

                .Item("PGR1").Total += .Item("07").Total

                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " + ex.Message)
        End Try

    End Function
#End Region

#Region "CONCEPTO 08 Compensacion"
    ''' <summary>
    ''' Follows the same pattern as p_07_CompensacionRET, for concept 08: the captured amount is
    ''' copied, added onto PGR1 and taxed in full.
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                'normal
                If .Item("08").Capturado Then .Item("08").Total = .Item("08").Cap1

                .Item("PGR1").Total += .Item("08").Total

                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " + ex.Message)
        End Try

    End Function

#End Region

#Region "CONCEPTO 08 Apoyo Pasajes"
    ''' <summary>
    ''' Concept 08A is either the captured amount or a 16-day base minus concept 31's total. The
    ''' result is added onto PGR2 and taxed in full.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR

                ' The reset means that an uncaptured 08A stays at 0 whenever concept 31's total is
                ' 0.
                .Item("08A").Total = 0
                mTrab.LoadKardexBasico() '---- para sacar info complementaria -----

                If .Item("08A").Capturado Then

                    .Item("08A").Total = .Item("08A").Cap1

                Else

                    ' The base is UMA_Diario when AplicaUma is exactly "SI", otherwise
                    ' SalarioMinimoDf, times 16. For example, a base of 100 gives 1600; with
                    ' concept 31 at 1000, 08A becomes 600. If concept 31 exceeds the base, the
                    ' result is negative.
                    Dim nExentos As Double = CDbl(IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 16
                    If .Item("31").Total <> 0 Then .Item("08A").Total = nExentos - .Item("31").Total

                End If

                ' PGR2 is not reset here, so this adds onto its value on entry.
                .Item("PGR2").Total += .Item("08A").Total

                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " + ex.Message)
        End Try

    End Function

#End Region

#End Region

#Region "Prima Dominical"
#Region "Horas Extraordinarias"



    ''' <summary>
    ''' Overtime and related pay, computed per week from time records. When the collection is
    ''' Nothing, nothing is touched, not even the resets.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        If mCONCEPTOSHrs IsNot Nothing Then

            Try

                With mPERIODO
                    With mCONCEPTOS
                        ' Only these three totals are reset. The Cap1 and Exento values of 10 and
                        ' 11, and everything in 17, 18, 10C, EX17 and EX18, are added onto the
                        ' values they hold on entry.
                        .Item("10").Total = 0
                        .Item("EX10").Total = 0

                        .Item("11").Total = 0

                        Dim AcumExentos As Double = 0
                        Dim mCOLeCTION_HRS As New CLS_TIEMPoEXTRA_COLLECTION
                        ' CantSemanas counts records, not distinct weeks, and is passed to the
                        ' helpers as NOEXENTO.
                        Dim CantSemanas As Integer = 0
                        Dim Semana As Integer = 0
                        Dim mTiempo_Extra As CLS_TIEMPoEXTRA = Nothing

                        For Each mHoras As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                            CantSemanas = CantSemanas + 1
                            ' A new merged record starts whenever the week differs from the
                            ' previous record's week, so merging relies on each week's records
                            ' arriving together.
                            If mHoras.Semana <> Semana Then
                                mTiempo_Extra = New CLS_TIEMPoEXTRA
                                mTiempo_Extra.ClaveConcepto = CStr(mHoras.Semana)

                            Else
                                mTiempo_Extra = mCOLeCTION_HRS.Item(CStr(mHoras.Semana))
                            End If

                            mTiempo_Extra.DescansoActuales = mTiempo_Extra.DescansoActuales + mHoras.DescansoActuales
                            mTiempo_Extra.DescansoAnteriores = mTiempo_Extra.DescansoAnteriores + mHoras.DescansoAnteriores
                            mTiempo_Extra.DescansoTotal = mTiempo_Extra.DescansoTotal + mHoras.DescansoTotal

                            mTiempo_Extra.FestivoActual = mTiempo_Extra.FestivoActual + mHoras.FestivoActual
                            mTiempo_Extra.FestivoAnteriores = mTiempo_Extra.FestivoAnteriores + mHoras.FestivoAnteriores
                            mTiempo_Extra.FestivoTotal = mTiempo_Extra.FestivoTotal + mHoras.FestivoTotal

                            mTiempo_Extra.HorasExtraActuales = mTiempo_Extra.HorasExtraActuales + mHoras.HorasExtraActuales
                            mTiempo_Extra.HorasExtraAnteriores = mTiempo_Extra.HorasExtraAnteriores + mHoras.HorasExtraAnteriores
                            mTiempo_Extra.HorasExtraTotales = mTiempo_Extra.HorasExtraTotales + mHoras.HorasExtraTotales

                            mTiempo_Extra.HorasExtra_fijas = mTiempo_Extra.HorasExtra_fijas + mHoras.HorasExtra_fijas

                            mTiempo_Extra.ClavePeriodo = mHoras.ClavePeriodo
                            mTiempo_Extra.Semana = mHoras.Semana
                            ' The truncation flag is combined with Or, so one truncated record
                            ' marks the whole week, and the second pass then skips that week.
                            mTiempo_Extra.IsSemanaTrunca = mTiempo_Extra.IsSemanaTrunca Or mHoras.IsSemanaTrunca

                            ' A merged record is added only when it is created; later records of
                            ' the same week update the object already in the collection.
                            If mHoras.Semana <> Semana Then mCOLeCTION_HRS.Add(mTiempo_Extra)
                            Semana = mHoras.Semana
                        Next
                        Semana = 0
                        ' Concept 10's Exento_UMA flag chooses UMA_Diario or SalarioMinimoDf as
                        ' the budget base for every week in this call.
                        Dim Exento_UMA_ As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        For Each mHoras As CLS_TIEMPoEXTRA In mCOLeCTION_HRS


                            ' The weekly exempt budget is 10 days of the base when the period
                            ' category starts with "Q", otherwise 5. For example, a base of 100
                            ' gives 500. It is recomputed for each week, so unused budget does not
                            ' carry over.
                            Dim TOPe_Dias As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                            Dim TOPe_ As Double = Exento_UMA_ * TOPe_Dias

                            ' The running exempt total resets on a change of week. Semana is
                            ' updated only for whole weeks.
                            If mHoras.Semana <> Semana Then AcumExentos = 0

                            Dim NOEXENTO As Double = CantSemanas
                            ' Hours up to the threshold (18 for "Q", 9 otherwise) count as doubles
                            ' and the rest as triples. For example, 12 hours outside "Q" give 9
                            ' doubles and 3 triples.
                            Dim HORAS_EXTRA_DOBLES_EXENTOS As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)

                            mHoras.HorasExtraDobles += IIf(mHoras.HorasExtraActuales >= HORAS_EXTRA_DOBLES_EXENTOS, HORAS_EXTRA_DOBLES_EXENTOS, mHoras.HorasExtraActuales)
                            mHoras.HorasExtraTriples += IIf(mHoras.HorasExtraActuales >= HORAS_EXTRA_DOBLES_EXENTOS, mHoras.HorasExtraActuales - HORAS_EXTRA_DOBLES_EXENTOS, 0)

                            ' Truncated weeks get no overtime, holiday, rest-day or fixed-hour pay
                            ' at all.
                            If mHoras.IsSemanaTrunca = False Then

                                ' The helper returns pay at index 0, exempt at 1, taxed at 2 and a
                                ' running exempt figure at 3.
                                Dim ArrHD() As Double = Me.SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mHoras.HorasExtraDobles, 0, NOEXENTO, AcumExentos, .Item("10").Exento_UMA)
                                .Item("10").Cap1 += mHoras.HorasExtraDobles
                                .Item("10").Total += ArrHD(0)
                                AcumExentos += ArrHD(3)
                                Dim ExentoMontoDOBLES As Double = ArrHD(1)

                                ' When the doubles' exempt amount reaches the remaining budget,
                                ' the budget is booked as exempt, the rest of the pay goes to
                                ' PGR1, and the budget drops to 0. Otherwise the full exempt
                                ' amount is booked and the budget shrinks: for example, 300 exempt
                                ' against 500 leaves 200 for the concepts below.
                                If ExentoMontoDOBLES >= TOPe_ Then
                                    .Item("EX10").Total += TOPe_
                                    .Item("10").Exento += TOPe_
                                    .Item("PGR1").Total += ArrHD(0) - TOPe_
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    TOPe_ = 0
                                Else
                                    .Item("EX10").Total += ArrHD(1)
                                    .Item("PGR1").Total += ArrHD(2)
                                    .Item("10").Exento += ArrHD(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    TOPe_ -= ArrHD(1)
                                    TOPe_ = IIf(TOPe_ <= 0, 0, TOPe_)
                                End If
                                ' Triple hours are taxed in full: their pay goes to concept 11 and
                                ' to PGR1, and no budget is used.
                                Dim ARR() As Double = Me.SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mHoras.HorasExtraTriples)
                                .Item("11").Cap1 = .Item("11").Cap1 + mHoras.HorasExtraTriples
                                .Item("11").Total = .Item("11").Total + ARR(0)
                                .Item("PGR1").Total += ARR(2)

                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                                'Festivo
                                Dim ARR_FESTIvo() As Double = Me.SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mHoras.FestivoActual, 0, NOEXENTO, AcumExentos, .Item("17").Exento_UMA)
                                ' The holiday helper's index 1 is the exempt amount, and its index
                                ' 3 feeds the running total.
                                .Item("17").Cap1 += mHoras.FestivoActual
                                .Item("17").Total += ARR_FESTIvo(0)
                                AcumExentos += ARR_FESTIvo(3)
                                Dim MontoExento As Double = ARR_FESTIvo(1)

                                ' With budget left and holiday pay present, the helper's exempt
                                ' amount is taken up to the remaining budget, and the budget then
                                ' drops to 0.
                                If MontoExento >= TOPe_ Or (TOPe_ > 0 And .Item("17").Total <> 0 And mHoras.FestivoActual > 0) Then
                                    If TOPe_ > 0 Then
                                        .Item("EX17").Total += Math.Min(MontoExento, TOPe_)
                                        .Item("17").Exento += Math.Min(MontoExento, TOPe_)
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        TOPe_ = 0
                                    ' With the budget already at 0, the holiday pay gets no exempt
                                    ' part; Gravado is recomputed from the accumulated total, and
                                    ' the budget stays 0.
                                    ElseIf .Item("17").Total <> 0 And MontoExento > 0 Then
                                        .Item("EX17").Total += 0
                                        .Item("17").Exento += 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        TOPe_ = 0
                                    End If


                                ElseIf MontoExento <> 0 Then
                                    .Item("EX17").Total += MontoExento
                                    .Item("17").Exento += MontoExento
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    TOPe_ -= MontoExento
                                    TOPe_ = IIf(TOPe_ <= 0, 0, TOPe_)
                                ElseIf .Item("17").Total <> 0 And MontoExento > 0 Then
                                    .Item("EX17").Total += 0
                                    .Item("17").Exento += 0
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    TOPe_ = 0
                                End If


                                'Descanso 
                                Dim ARR_DESCANSO() As Double = Me.SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mHoras.DescansoActuales, 0, NOEXENTO, AcumExentos, .Item("18").Exento_UMA)

                                ' For rest days, the comparisons use the helper's index 3, while
                                ' the partial case books index 1.
                                .Item("18").Cap1 += mHoras.DescansoActuales
                                .Item("18").Total += ARR_DESCANSO(0)
                                AcumExentos += ARR_DESCANSO(3)
                                MontoExento = ARR_DESCANSO(3)
                                If MontoExento >= TOPe_ And TOPe_ > 0 Then
                                    .Item("EX18").Total += TOPe_
                                    .Item("18").Exento += TOPe_
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    TOPe_ = 0
                                ElseIf MontoExento > 0 And TOPe_ > 0 And MontoExento < TOPe_ Then
                                    .Item("EX18").Total += ARR_DESCANSO(1)
                                    .Item("18").Exento += ARR_DESCANSO(1)
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    TOPe_ -= ARR_DESCANSO(1)
                                    TOPe_ = IIf(TOPe_ <= 0, 0, TOPe_)
                                ' Any other case with a nonzero rest-day total, including an
                                ' exhausted budget, books nothing as exempt, recomputes Gravado
                                ' and ends the budget.
                                ElseIf .Item("18").Total <> 0 And MontoExento >= 0 Then
                                    .Item("EX18").Total += 0
                                    .Item("18").Exento += 0
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    TOPe_ = 0
                                End If

                                ' For fixed hours, index 1 is both added to the running total and
                                ' compared against the budget.
                                Dim ArrHDF() As Double = Me.SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, mHoras.HorasExtra_fijas, 0, NOEXENTO, AcumExentos, .Item("10C").Exento_UMA)
                                .Item("10C").Cap1 += mHoras.HorasExtra_fijas
                                .Item("10C").Total += ArrHDF(0)
                                AcumExentos += ArrHDF(1)
                                MontoExento = ArrHDF(1)
                                If MontoExento >= TOPe_ And TOPe_ > 0 Then
                                    ' The exempt part of fixed hours goes into EX10, so EX10 holds
                                    ' both doubles and fixed hours.
                                    .Item("EX10").Total += TOPe_
                                    .Item("10C").Exento += TOPe_
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    TOPe_ = 0
                                ElseIf MontoExento > 0 And TOPe_ > 0 And MontoExento < TOPe_ Then
                                    .Item("EX10").Total += ArrHDF(1)
                                    .Item("10C").Exento += ArrHDF(1)
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    TOPe_ -= ArrHDF(1)
                                    TOPe_ = IIf(TOPe_ <= 0, 0, TOPe_)
                                ElseIf .Item("10C").Total <> 0 And MontoExento >= 0 Then
                                    .Item("EX10").Total += 0
                                    .Item("10C").Exento += 0
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    TOPe_ = 0
                                End If

                                Semana = mHoras.Semana
                            End If

                        Next

                        ' EXEN gains the three exempt accumulators. EX17 and EX18 are not reset
                        ' here, so any amounts they held on entry are included.
                        .Item("EXEN").Total += .Item("EX10").Total
                        .Item("EXEN").Total += .Item("EX17").Total
                        .Item("EXEN").Total += .Item("EX18").Total

                    End With
                End With

            Catch ex As Exception

                MessageBox.Show("p_10_HORAS_EXTRAS_ : " + ex.Message)

            End Try



        End If

    End Function

    ''' <summary>
    ''' Pay for triple hours is daily salary / 8 × 3 × hours, all taxed. For example, a daily salary
    ''' of 400 and 3 hours give 50 × 3 × 3 = 450. Indices 1 and 3 stay 0, and zero or negative hours
    ''' return all zeros. On an exception it shows a message and returns Nothing, so the caller's
    ''' indexing fails inside the caller's own handler.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal Horas As Double) As Double()

        Try
            With mTRABAJADOR

                Dim ArrResult(3) As Double

                If Horas > 0 Then
                    ArrResult(0) = (.SueldoDiario / 8) * 3 * Horas
                    ArrResult(2) = ArrResult(0)
                    ArrResult(2) = ArrResult(0)
                End If

                Return ArrResult

            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pay for double hours, split into exempt and taxed parts and capped by the exempt amount
    ''' already used in the week. Zero or negative hours return five zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                       ByVal Horas As Double,
                                       ByVal MontoAnterior As Double,
                                        ByVal nExentos As Integer,
                                        ByVal AcumEx As Double,
                                        ByVal ExentoUMA As Boolean) As Double()

        Try

            With mTRABAJADOR
                With mPERIODO
                    Dim Arrresp(4) As Double
                    Dim Exentos As Double

                    If Horas > 0 Then

                        Dim VALOR_UMA As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim EX As Double = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                        ' Exentos is the base (UMA_Diario or SalarioMinimoDf, chosen by ExentoUMA)
                        ' times 10 for a "Q" category, otherwise times 5. For example, a base of
                        ' 100 outside "Q" gives 500.
                        Exentos = VALOR_UMA * EX

                        Arrresp(0) = mTRABAJADOR.SueldoDiario / 8 * 2 * Horas

                        ' When the daily salary is at or below SalarioMinimoDf, the whole pay is
                        ' exempt before the cap below, and the taxed part stays 0.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            Arrresp(1) = Arrresp(0)
                            Arrresp(3) = Arrresp(0)
                        Else
                            ' Otherwise half the pay is exempt, up to Exentos. For example, a
                            ' daily salary of 400 and 9 hours give a pay of 900 and a half of 450;
                            ' with Exentos at 500, 450 is exempt and 450 taxed.
                            If Arrresp(0) / 2 <= Exentos Then

                                Arrresp(1) = Arrresp(0) / 2
                                Arrresp(2) = Arrresp(0) / 2
                                Arrresp(3) = Arrresp(0) / 2
                            Else
                                Arrresp(1) = Exentos
                                Arrresp(2) = Arrresp(0) - Exentos
                                Arrresp(3) = Exentos
                            End If
                        End If

                        ' The cap includes AcumEx. Continuing the example, an AcumEx of 100 gives
                        ' 100 + 450 > 500, so 400 is exempt, 500 taxed, and index 3 becomes 500.
                        ' Without the overflow, index 3 becomes AcumEx plus this exempt amount.
                        If (AcumEx + Arrresp(3)) > Exentos Then
                            Arrresp(1) = Exentos - AcumEx
                            If Arrresp(1) < 0 Then Arrresp(1) = 0
                            Arrresp(2) = Arrresp(0) - Arrresp(1)
                            Arrresp(3) = Exentos
                        Else
                            Arrresp(3) = AcumEx + Arrresp(3)
                        End If

                    End If

                    Return Arrresp

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pay for fixed hours is daily salary / 7 × 2 × hours, and the exempt limit is 5 days of the
    ''' base whatever the category. For example, a daily salary of 350 and 2 hours give 200; half of
    ''' that, 100, is within a limit of 500, so 100 is exempt and 100 taxed.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                       ByVal Horas As Double,
                                       ByVal MontoAnterior As Double,
                                        ByVal nExentos As Integer,
                                        ByVal AcumEx As Double,
                                        ByVal ExentoUMA As Boolean) As Double()

        Try

            With mTRABAJADOR
                Dim Arrresp(4) As Double
                Dim Exentos As Double

                If Horas > 0 Then

                    Dim VALOR_UMA As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Exentos = VALOR_UMA * 5

                    Arrresp(0) = .SueldoDiario / 7 * 2 * Horas

                    ' At or below SalarioMinimoDf, the whole pay is exempt and reported at both
                    ' index 1 and index 3, and the taxed part stays 0.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        Arrresp(1) = Arrresp(0)
                        Arrresp(3) = Arrresp(0)
                    Else
                        If Arrresp(0) / 2 <= Exentos Then

                            Arrresp(1) = Arrresp(0) / 2
                            Arrresp(2) = Arrresp(0) / 2
                            Arrresp(3) = Arrresp(0) / 2
                        Else
                            Arrresp(1) = Exentos
                            Arrresp(2) = Arrresp(0) - Exentos
                            Arrresp(3) = Exentos
                        End If
                    End If
                End If

                ' Zero or negative hours return five zeros, so the caller's branches book no
                ' exempt amount for fixed hours.
                Return Arrresp

            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " + ex.Message)
        End Try

    End Function

#End Region
#End Region


End Class
