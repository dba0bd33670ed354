' Computes a group of payroll concepts for one worker in one period by reading and writing entries
' of a concepts collection keyed by string codes. Each concept method takes a captured amount
' (Cap1) when the entry is marked Capturado, otherwise derives it, then splits Total into Exento
' and Gravado; some also add into the PGR1 or PGR2 accumulators. The overtime method first merges
' time-extra records into one entry per week, then walks the weeks and runs double hours, triple
' hours, holiday pay, rest-day pay and fixed hours in that fixed order, all drawing on one weekly
' exemption cap. The private helpers return arrays of amounts (total, exempt, taxable, running
' exempt) that the caller posts to the concepts. Every method catches its own exceptions and only
' shows a message box, so a failure leaves the collection partly updated and the run continues.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.PROCPROMEDIOS

Partial Public Class CLS_IXLEDOR
    Implements I_FORMULARIO


#Region "CONCEPTOS"
    ''' <summary>
    ''' PERCEPCIÓN GRAVABLE
    ''' </summary>
    ''' <remarks></remarks>
    Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            With mCONCEPTOS
                ' Both totals are cleared first, so when no branch below assigns them (captured
                ' value zero, wrong operation, dates outside the previous period) the concept ends
                ' at zero instead of keeping an earlier value.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0

                'SI LA VAEINTE DE CAPTURA SUPERA A LOS DIAS PENDIENTES CALCULADOS ENTONCES EL MONTO QUE PREVALECE ES EL DE CAPTURA
                If .Item("DPEND").Capturado Then
                    ' A captured DPEND of zero counts as no value: both totals stay zero, and
                    ' because the Else branch is skipped the days are not derived from dates
                    ' either.
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        ' Concept 05 keeps the day count in Cap1 and pays days times daily salary,
                        ' e.g. 3 days at 250.00 gives 750.00.
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    'VERIFICA SI SE HAN CAPTURADO DIAS PENDIENTES
                    If .Item("05").Capturado Then
                        ' A captured 05 is taken as a ready amount, not as days, so it is not
                        ' multiplied by the daily salary.
                        If .Item("05").Cap1 <> 0 Then
                            .Item("05").Total = .Item("05").Cap1
                        End If
                    Else
                        'VERIFICA QUE SEA IMSS ANTERIOR CON CALCULO DE DIAS PROMEDIO DE FALTISTAS
                        If Operacion.Trim = "N" Then
                            ' Applies only to a worker who earned nothing in the previous period
                            ' and whose last movement is "A" or "R".
                            If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                                ' The last movement must fall inside the previous period, with
                                ' both ends included.
                                If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                    ' DayOfYear counts whole days between the two dates, e.g. a
                                    ' movement on the 10th and a period starting on the 16th gives
                                    ' 6 pending days.
                                    .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                    ' A movement dated after the period start gives a negative
                                    ' count, which is clamped to zero.
                                    If .Item("DPEND").Total < 0 Then
                                        .Item("DPEND").Total = 0
                                    End If
                                    .Item("05").Cap1 = .Item("DPEND").Total
                                    .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                                End If

                                'SI NO PERCIBIO NADA EN EL PERIODO ANTERIOR Y NO TIENE UN MOVIMIENTO NI FECHA DE TERMINO DEL PERIODO
                                'EL CALCULO DE DIAS PENDIENTES ES LA FECHA DE INGRESO HASTA EL FINAL DEL PERIO DO
                            ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then
                                If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                    .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)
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
                ' Concept 05 is wholly taxable; the split runs after every branch, so even a zero
                ' total ends with Exento and Gravado at zero.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' PERCEPCION EXENTA
    ''' </summary>
    ''' <remarks></remarks>
    Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Without a capture the method leaves Total as it already was; it never clears it.
                If .Item("06").Capturado Then
                    .Item("06").Total = .Item("06").Cap1
                End If
                ' The whole amount is exempt and nothing is taxable.
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' PERCEPCION GRAVABLE
    ''' </summary>
    ''' <remarks></remarks>
    Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Without a capture Total keeps its prior value, since this method does not clear
                ' it.
                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1
                End If
                ' PGR1 is only added to here, never cleared, so each call adds this concept's
                ' total once more.
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' PERCEPCION GRAVABLE
    ''' </summary>
    ''' <remarks></remarks>
    Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Same pattern as concept 07: the captured value wins, otherwise Total is left as
                ' it was.
                If .Item("08").Capturado Then
                    .Item("08").Total = .Item("08").Cap1
                End If
                ' Adds into the same PGR1 accumulator as concept 07.
                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the gap between sixteen days of a daily base and what concept 31 already paid in the
    ''' period, unless an amount was captured.
    ''' </summary>
    Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mSUELDO_PSI As Double

        Try
            With mCONCEPTOS
                .Item("08A").Total = 0
                'ACTUALIZA KARDEX BASICO
                With mTRABAJADOR
                    ' Runs before the amount is worked out; nothing it loads is read directly in
                    ' this method.
                    .LoadKardexBasico()
                End With

                ' A captured value replaces the derived amount entirely, including a captured
                ' zero.
                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    'BUSCA EL SUELDO BASICO
                    mSUELDO_PSI = CDbl(IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 16
                    'SE  RESTA LO PAGADO EN EL PERIODO 
                    If .Item("31").Total <> 0 Then
                        ' Concept 31 must already be computed when this runs. Example: base 100
                        ' gives 1600, and 31 at 1200 leaves 400. If 31 is zero, 08A stays at zero,
                        ' and if 31 is above the product the result is negative.
                        .Item("08A").Total = mSUELDO_PSI - .Item("31").Total
                    End If
                End If
                ' Unlike 07 and 08, this concept adds into PGR2.
                .Item("PGR2").Total += .Item("08A").Total
                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function

#End Region

#Region "TIEMPOS EXTRAS"


    ''' <summary>
    ''' Prices overtime, holiday and rest-day work week by week and shares one exemption cap per
    ''' week across them; the order of the steps inside a week decides which concept uses the cap
    ''' first.
    ''' </summary>
    Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        ' With no time-extra records nothing runs, and concepts 10, EX10 and 11 keep whatever
        ' totals they had.
        If mCONCEPTOSHrs Is Nothing = False Then
            Try
                With mPERIODO
                    With mCONCEPTOS

                        ' Only these three totals are cleared; Cap1 and Exento of these concepts,
                        ' and the 17, 18, 10C, EX17 and EX18 entries, are only added to below.
                        .Item("10").Total = 0
                        .Item("EX10").Total = 0
                        .Item("11").Total = 0

                        Dim nAcumuladoExentos As Double = 0
                        Dim mTIEMPOSEXTRAS As CLS_TIEMPoEXTRA_COLLECTION = New CLS_TIEMPoEXTRA_COLLECTION
                        Dim mTIEMPOEXTRA As CLS_TIEMPoEXTRA
                        Dim mSEMANAACTUAL As CLS_TIEMPoEXTRA

                        'SE EJECUTAN LAS HORAS EXTRAS FIJAS EN CONJUNTO CON LAS DOBLES Y TRIPLES
                        Dim nSemana As Integer
                        ' Counts the raw records, not weeks; the count is passed to the helpers as
                        ' the number of exemptions.
                        Dim nRegistros As Integer = 0
                        ' Records are merged by comparing each one only with the previous one, so
                        ' records of the same week must arrive next to each other to land in a
                        ' single entry.
                        For Each mTIEMPOEXTRA In mCONCEPTOSHrs
                            nRegistros += 1
                            If mTIEMPOEXTRA.Semana <> nSemana Then
                                mSEMANAACTUAL = New CLS_TIEMPoEXTRA
                                mSEMANAACTUAL.ClaveConcepto = mTIEMPOEXTRA.Semana.ToString
                            Else
                                ' A further record of the current week updates the entry already
                                ' stored under the week number as its key.
                                mSEMANAACTUAL = mTIEMPOSEXTRAS.Item(mTIEMPOEXTRA.Semana.ToString)
                            End If

                            mSEMANAACTUAL.DescansoActuales += mTIEMPOEXTRA.DescansoActuales
                            mSEMANAACTUAL.DescansoAnteriores += mTIEMPOEXTRA.DescansoAnteriores
                            mSEMANAACTUAL.DescansoTotal += mTIEMPOEXTRA.DescansoTotal

                            mSEMANAACTUAL.FestivoActual += mTIEMPOEXTRA.FestivoActual
                            mSEMANAACTUAL.FestivoAnteriores += mTIEMPOEXTRA.FestivoAnteriores
                            mSEMANAACTUAL.FestivoTotal += mTIEMPOEXTRA.FestivoTotal

                            mSEMANAACTUAL.HorasExtraActuales += mTIEMPOEXTRA.HorasExtraActuales
                            mSEMANAACTUAL.HorasExtraAnteriores += mTIEMPOEXTRA.HorasExtraAnteriores
                            mSEMANAACTUAL.HorasExtraTotales += mTIEMPOEXTRA.HorasExtraTotales

                            mSEMANAACTUAL.HorasExtra_fijas += mTIEMPOEXTRA.HorasExtra_fijas
                            ' A week counts as truncated if any of its records is truncated.
                            mSEMANAACTUAL.IsSemanaTrunca = mSEMANAACTUAL.IsSemanaTrunca Or mTIEMPOEXTRA.IsSemanaTrunca

                            mSEMANAACTUAL.ClavePeriodo = mTIEMPOEXTRA.ClavePeriodo
                            mSEMANAACTUAL.Semana = mTIEMPOEXTRA.Semana
                            ' The entry is added once, when its week first appears; later records
                            ' of that week update it through the lookup above.
                            If mTIEMPOEXTRA.Semana <> nSemana Then mTIEMPOSEXTRAS.Add(mSEMANAACTUAL)
                            nSemana = mTIEMPOEXTRA.Semana

                        Next
                        ' Cleared so that the first week of the second loop is treated as a new
                        ' week.
                        nSemana = 0

                        Dim mReturn() As Double
                        Dim mResidual As Double

                        Dim mRESIDUAL_UMA_TOTAL As Double
                        Dim mRESIDUAL_UMA_ACTUAL As Double
                        Dim mExentos As Double
                        Dim mResidualFestivo As Integer

                        ' The daily base for the cap is the daily UMA when concept 10 is flagged
                        ' Exento_UMA, otherwise the minimum wage.
                        mRESIDUAL_UMA_TOTAL = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        Dim mFactorAjuste As Integer

                        For Each mTIEMPOEXTRA In mTIEMPOSEXTRAS

                            ' The cap is rebuilt at the start of every week: base times 10 for
                            ' categories starting with "Q", else base times 5, e.g. a base of 100
                            ' gives 1000 or 500.
                            mFactorAjuste = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                            mRESIDUAL_UMA_ACTUAL = mRESIDUAL_UMA_TOTAL * mFactorAjuste

                            'NUEVO VALOR PARA EXCENTAR EN CONJUNTO LAS HORAS FIJAS DOBLES Y TRIPLES
                            If mTIEMPOEXTRA.Semana <> nSemana Then
                                ' The running exempt sum starts again whenever the week changes.
                                nAcumuladoExentos = 0
                            End If
                            mExentos = nRegistros
                            ' Up to 9 hours (18 for "Q" categories) are doubles and the rest are
                            ' triples, e.g. 12 hours outside "Q" gives 9 doubles and 3 triples.
                            mResidualFestivo = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)
                            mTIEMPOEXTRA.HorasExtraDobles += IIf(mTIEMPOEXTRA.HorasExtraActuales >= mResidualFestivo, mResidualFestivo, mTIEMPOEXTRA.HorasExtraActuales)
                            mTIEMPOEXTRA.HorasExtraTriples += IIf(mTIEMPOEXTRA.HorasExtraActuales >= mResidualFestivo, mTIEMPOEXTRA.HorasExtraActuales - mResidualFestivo, 0)

                            ' EXCENTO EL RESIDUAL
                            If mTIEMPOEXTRA.IsSemanaTrunca = False Then
                                ' Returned slots: 0 total, 1 exempt, 2 taxable, 3 running exempt
                                ' for the week.
                                mReturn = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mTIEMPOEXTRA.HorasExtraDobles, 0, mExentos, nAcumuladoExentos, .Item("10").Exento_UMA)

                                .Item("10").Cap1 += mTIEMPOEXTRA.HorasExtraDobles
                                .Item("10").Total += mReturn(0)
                                ' Slot 3 already includes the running sum passed in plus this
                                ' concept's own exempt part, capped at the weekly limit, and it is
                                ' added onto the running sum.
                                nAcumuladoExentos += mReturn(3)
                                mResidual = mReturn(1)
                                ' When the exempt amount reaches the remaining cap, only the
                                ' remaining cap is exempted and the cap is used up; this branch
                                ' does not add to PGR1.
                                If mResidual >= mRESIDUAL_UMA_ACTUAL Then
                                    .Item("EX10").Total += mRESIDUAL_UMA_ACTUAL
                                    .Item("10").Exento += mRESIDUAL_UMA_ACTUAL
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    mRESIDUAL_UMA_ACTUAL = 0
                                Else
                                    ' Otherwise the helper's exempt amount is taken in full, its
                                    ' taxable part goes to PGR1, and the remaining cap shrinks,
                                    ' not below zero.
                                    .Item("EX10").Total += mReturn(1)
                                    .Item("PGR1").Total += mReturn(2)
                                    .Item("10").Exento += mReturn(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    mRESIDUAL_UMA_ACTUAL -= mReturn(1)
                                    mRESIDUAL_UMA_ACTUAL = IIf(mRESIDUAL_UMA_ACTUAL <= 0, 0, mRESIDUAL_UMA_ACTUAL)
                                End If


                                ' Triple hours never draw on the cap and are fully taxable.
                                mReturn = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mTIEMPOEXTRA.HorasExtraTriples)
                                .Item("11").Cap1 += mTIEMPOEXTRA.HorasExtraTriples
                                .Item("11").Total += mReturn(0)
                                .Item("PGR1").Total += mReturn(2)
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento


                                ' Holiday pay uses concept 17's own UMA flag for its base but
                                ' draws on the same weekly cap as the double hours.
                                mReturn = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mTIEMPOEXTRA.FestivoActual, 0, mExentos, nAcumuladoExentos, .Item("17").Exento_UMA)
                                .Item("17").Cap1 += mTIEMPOEXTRA.FestivoActual
                                .Item("17").Total += mReturn(0)

                                nAcumuladoExentos += mReturn(3)
                                mResidual = mReturn(1)
                                ' Holiday pay takes its returned exempt amount, up to the
                                ' remaining cap, whenever some cap remains and holiday pay
                                ' exists. It then closes the week's cap, even when that amount
                                ' was smaller than what remained.
                                If mResidual >= mRESIDUAL_UMA_ACTUAL Or (mRESIDUAL_UMA_ACTUAL > 0 And .Item("17").Total <> 0 And mTIEMPOEXTRA.FestivoActual > 0) Then

                                    If mRESIDUAL_UMA_ACTUAL > 0 Then
                                        .Item("EX17").Total += Math.Min(mReturn(1), mRESIDUAL_UMA_ACTUAL)
                                        .Item("17").Exento += Math.Min(mReturn(1), mRESIDUAL_UMA_ACTUAL)
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        mRESIDUAL_UMA_ACTUAL = 0
                                    ' With the cap already used up, holiday pay stays fully
                                    ' taxable and the cap stays closed.
                                    ElseIf .Item("17").Total <> 0 And mResidual > 0 Then
                                        .Item("EX17").Total += 0
                                        .Item("17").Exento += 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        mRESIDUAL_UMA_ACTUAL = 0
                                    End If
                                ElseIf mResidual <> 0 Then
                                    ' Reached only when the test above fails, for example holiday
                                    ' days of zero with a nonzero exempt amount; that amount is
                                    ' exempted in full and taken off the cap.
                                    .Item("EX17").Total += mResidual
                                    .Item("17").Exento += mResidual
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    mRESIDUAL_UMA_ACTUAL -= mResidual
                                    mRESIDUAL_UMA_ACTUAL = IIf(mRESIDUAL_UMA_ACTUAL <= 0, 0, mRESIDUAL_UMA_ACTUAL)

                                ElseIf .Item("17").Total <> 0 And mResidual > 0 Then
                                    .Item("EX17").Total += 0
                                    .Item("17").Exento += 0
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    mRESIDUAL_UMA_ACTUAL = 0
                                End If


                                ' Rest-day pay is placed after holiday pay, so it only gets what
                                ' the earlier steps left of the cap.
                                mReturn = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mTIEMPOEXTRA.DescansoActuales, 0, mExentos, nAcumuladoExentos, .Item("18").Exento_UMA)
                                .Item("18").Cap1 += mTIEMPOEXTRA.DescansoActuales
                                .Item("18").Total += mReturn(0)
                                nAcumuladoExentos += mReturn(3)
                                ' The cap test here uses the running sum in slot 3, while the
                                ' partial branch below exempts slot 1.
                                mResidual = mReturn(3)

                                'Calulo monto exento
                                If mResidual >= mRESIDUAL_UMA_ACTUAL And mRESIDUAL_UMA_ACTUAL > 0 Then

                                    ' The running sum reached the remaining cap, so exactly the
                                    ' remaining cap is exempted and the cap is used up.
                                    .Item("EX18").Total += mRESIDUAL_UMA_ACTUAL
                                    .Item("18").Exento += mRESIDUAL_UMA_ACTUAL
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    mRESIDUAL_UMA_ACTUAL = 0
                                ElseIf mResidual > 0 And mRESIDUAL_UMA_ACTUAL > 0 And mResidual < mRESIDUAL_UMA_ACTUAL Then

                                    .Item("EX18").Total += mReturn(1)
                                    .Item("18").Exento += mReturn(1)
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    mRESIDUAL_UMA_ACTUAL -= mReturn(1)
                                    mRESIDUAL_UMA_ACTUAL = IIf(mRESIDUAL_UMA_ACTUAL <= 0, 0, mRESIDUAL_UMA_ACTUAL)

                                ' No cap was left (or the sum was zero) while rest-day pay exists:
                                ' nothing is exempted and the cap is closed.
                                ElseIf .Item("18").Total <> 0 And mResidual >= 0 Then
                                    .Item("EX18").Total += 0
                                    .Item("18").Exento += 0
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    mRESIDUAL_UMA_ACTUAL = 0

                                End If


                                ' Fixed hours come last and only get what is left of the cap after
                                ' every other concept of the week.
                                mReturn = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, mTIEMPOEXTRA.HorasExtra_fijas, 0, mExentos, nAcumuladoExentos, .Item("10C").Exento_UMA)
                                .Item("10C").Cap1 += mTIEMPOEXTRA.HorasExtra_fijas
                                .Item("10C").Total += mReturn(0)
                                ' Unlike the other steps, the running sum grows by the exempt
                                ' amount in slot 1, because this helper does not build a running
                                ' sum.
                                nAcumuladoExentos += mReturn(1)
                                mResidual = mReturn(1)
                                If mResidual >= mRESIDUAL_UMA_ACTUAL And mRESIDUAL_UMA_ACTUAL > 0 Then

                                    ' Exempt fixed hours are recorded in EX10, the same exempt
                                    ' concept used by the double hours.
                                    .Item("EX10").Total += mRESIDUAL_UMA_ACTUAL
                                    .Item("10C").Exento += mRESIDUAL_UMA_ACTUAL
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    mRESIDUAL_UMA_ACTUAL = 0
                                ElseIf mResidual > 0 And mRESIDUAL_UMA_ACTUAL > 0 And mResidual < mRESIDUAL_UMA_ACTUAL Then

                                    .Item("EX10").Total += mReturn(1)
                                    .Item("10C").Exento += mReturn(1)
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    mRESIDUAL_UMA_ACTUAL -= mReturn(1)
                                    mRESIDUAL_UMA_ACTUAL = IIf(mRESIDUAL_UMA_ACTUAL <= 0, 0, mRESIDUAL_UMA_ACTUAL)

                                ElseIf .Item("10C").Total <> 0 And mResidual >= 0 Then
                                    .Item("EX10").Total += 0
                                    .Item("10C").Exento += 0
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    mRESIDUAL_UMA_ACTUAL = 0

                                End If

                                ' The week is recorded only for weeks that were processed, not for
                                ' truncated ones.
                                nSemana = mTIEMPOEXTRA.Semana

                            End If

                        Next

                        'AJUSTE FINAL EXENTO
                        .Item("EXEN").Total += .Item("EX10").Total
                        ' EXEN is added to, not set, and EX17 and EX18 are not cleared in this
                        ' method, so whatever they held before the call is included.
                        .Item("EXEN").Total += .Item("EX17").Total
                        .Item("EXEN").Total += .Item("EX18").Total

                    End With
                End With


            Catch ex As Exception
                MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
            End Try
        End If
    End Function

    ''' <summary>
    ''' Prices triple hours at three times the hourly rate, with the whole amount taxable.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim mTotales(3) As Double

        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    ' The hourly rate is daily salary over 8, e.g. 240 daily with 3 hours gives 30
                    ' × 3 × 3 = 270.
                    mTotales(0) = .SueldoDiario / 8 * 3 * Horas
                    ' Slot 2 (taxable) equals the total, while slots 1 and 3 stay zero; hours of
                    ' zero or less return all zeros.
                    mTotales(2) = mTotales(0)
                    mTotales(2) = mTotales(0)
                End If
            End With

            Return mTotales
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices double hours and works out their exempt part against the weekly cap, taking into
    ''' account what other concepts of the week already exempted (AcumEx).
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal Horas As Double, _
                                                ByVal MontoAnterior As Double, _
                                                ByVal nExentos As Integer, _
                                                ByVal AcumEx As Double, _
                                                ByVal ExentoUMA As Boolean) As Double()
        Dim mResidual As Double
        Dim mTotales(4) As Double ' 0=TOTAL | 1=EXENTOS | 2=GRAVABLES | 3=EXENTOS (TIP ENTRADA) | 4= RESIDUAL

        Try
            With mTRABAJADOR
                With mPERIODO
                    If Horas > 0 Then

                        Dim mRESIDUAL_UMA As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim mFactorAjuste As Double = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)

                        ' Same cap as in the caller: daily base times 10 for "Q" categories,
                        ' otherwise times 5.
                        mResidual = mRESIDUAL_UMA * mFactorAjuste

                        ' Two times the hourly rate (daily over 8), e.g. 400 daily with 9 hours
                        ' gives 50 × 2 × 9 = 900.
                        mTotales(0) = mTRABAJADOR.SueldoDiario / 8 * 2 * Horas

                        ' A worker earning at most the minimum wage gets the whole amount exempt
                        ' and nothing taxable.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            mTotales(1) = mTotales(0)
                            mTotales(3) = mTotales(0)
                        ElseIf mTotales(0) / 2 <= mResidual Then
                            ' Half is exempt while that half fits the cap: 900 against a cap of
                            ' 500 gives 450 exempt and 450 taxable.
                            mTotales(1) = mTotales(0) / 2
                            mTotales(2) = mTotales(0) / 2
                            mTotales(3) = mTotales(0) / 2
                        Else
                            ' Past the cap only the cap is exempt, e.g. 1800 against 500 gives 500
                            ' exempt and 1300 taxable.
                            mTotales(1) = mResidual
                            mTotales(2) = mTotales(0) - mResidual
                            mTotales(3) = mResidual
                        End If
                        'CALCULA EXENTOS DE CONCEPTOS EN CONJUNTO

                        If AcumEx + mTotales(3) > mResidual Then
                            ' When the running sum would pass the cap, the exempt amount shrinks
                            ' to what is left of the cap, floored at zero, and the running sum is
                            ' set to the cap. Example: cap 500, AcumEx 300, own 450 gives 200
                            ' exempt and a running sum of 500.
                            mTotales(1) = mResidual - AcumEx
                            If mTotales(1) < 0 Then
                                mTotales(1) = 0
                            End If
                            mTotales(3) = mResidual
                        Else
                            ' Below the cap, the running sum is AcumEx plus this concept's exempt
                            ' part.
                            mTotales(3) = AcumEx + mTotales(3)
                        End If
                    End If
                End With
            End With

            Return mTotales
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Prices fixed extra hours at two times a rate of daily salary over 7, against a cap of five
    ''' times the daily base whatever the period category.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal Horas As Double, _
                                           ByVal MontoAnterior As Double, _
                                           ByVal nExentos As Integer, _
                                           ByVal AcumEx As Double, _
                                           ByVal ExentoUMA As Boolean) As Double()
        Dim mResidual As Double
        Dim mTotales(4) As Double ' 0=TOTAL | 1=EXENTOS | 2=GRAVABLES | 3=EXENTOS (PARA ENTRADA)

        Try

            With mTRABAJADOR
                If Horas > 0 Then

                    Dim mRESIDUAL_UMA As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    mResidual = mRESIDUAL_UMA * 5


                    ' For example, 350 daily with 4 hours gives 50 × 2 × 4 = 400, of which half
                    ' (200) is exempt when that fits the cap.
                    mTotales(0) = .SueldoDiario / 7 * 2 * Horas

                    ' At or below the minimum wage the whole amount is exempt.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        mTotales(1) = mTotales(0)
                        mTotales(3) = mTotales(0)
                    ElseIf mTotales(0) / 2 <= mResidual Then
                        mTotales(1) = mTotales(0) / 2
                        mTotales(2) = mTotales(0) / 2
                        mTotales(3) = mTotales(0) / 2
                    Else
                        mTotales(1) = mResidual
                        mTotales(2) = mTotales(0) - mResidual
                        ' Slot 3 holds only this concept's own exempt part, not a running sum,
                        ' because this helper never reads AcumEx.
                        mTotales(3) = mResidual
                    End If
                End If
            End With

            Return mTotales
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function

#End Region


End Class
