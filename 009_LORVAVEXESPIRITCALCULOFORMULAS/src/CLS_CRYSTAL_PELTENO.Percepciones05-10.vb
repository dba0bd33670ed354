' Computes several payroll earning concepts for one worker and period by writing Total, Cap1,
' Exento and Gravado on items of a concept collection keyed by code, not through the return value.
' Each routine first honours a captured amount on its concept and otherwise derives the figure
' from worker data, the global parameters in gPARAMS02 or other concepts already in the
' collection, so concept 31 must hold its total before the 08A routine runs. Several routines add
' into PGR1, PGR2 and EXEN without resetting them, so call count and order change those sums. The
' overtime routine merges time records by week, splits hours into double and triple pay, and feeds
' helper routines whose returned arrays carry pay, exempt part, taxable part and a running exempt
' sum, all drawing exemptions from one weekly cap. Errors are shown in a message box and
' swallowed.
#Region "Librerias"

Imports System.Data.Odbc

Imports LORVAVEX.VariablesGlobales
Imports LORVAVEX.Formularios
Imports LORVAVEX.Reportes
Imports LORVAVEX.ENTIDADES

#End Region

Partial Public Class CLS_CRYSTAL_PELTENO
    Implements I_FORMULARIO

#Region "Cálculo de PERCEPCIONES"

    ''' <summary>
    ''' Pays the days still owed to a worker who joined or rejoined in the previous period as
    ''' concept 05 at the daily wage, with DPEND holding the day count. A captured DPEND wins, then
    ''' a captured 05 amount, and only when Operacion trims to "N" is the count derived from dates.
    ''' The function has no Return, so callers get Nothing; results live on the concept items.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPOEXTRA_COLLECTION, ByVal Operacion As String) As Object
        Try

            With mCONCEPTOS

                ' Both totals start at zero so that a worker who fits none of the branches below
                ' ends with no pending-days payment rather than a figure from an earlier run.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0

                'Si el concepto es CAPTURADO y la captura fue mayor que 0
                '	DPEND.TOTAL = Cantidad capturada
                'Si el ingresado en la misma quincena
                'Si no
                '	Si el concepto = DPEND fue capturado
                '		Si el DPEND.CAPTURA1 fue CAPTURADO
                '	Sino
                'Compara el mes de ingreso con el mes del periodo actual		
                'Si el Mes de ingreso fue = mes del periodo actual
                'si no
                '	DPEND.TOTAL = 0
                '	DPEND.CAP1 = 0
                '	Compara la fecha de ingreso con la anterior fecha de periodo (dia - mes - año)

                If .Item("DPEND").Capturado Then
                    ' A captured day count of zero is ignored and leaves both totals at zero;
                    ' otherwise the days become the 05 quantity, so 3 days at a daily wage of 400
                    ' give 1200.
                    If Not .Item("DPEND").Cap1 = 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ' Reached only when DPEND is not captured; here Cap1 is taken as the money amount
                ' itself, not a number of days, and 05.Cap1 keeps its captured value.
                ElseIf .Item("05").Capturado Then
                    If Not .Item("05").Cap1 = 0 Then
                        .Item("05").Total = .Item("05").Cap1
                    End If
                    'Si la operacion no es nueva Operacion = "N"
                    'Si el percibido quincenal anterior es 0 Si y solo Si recibio la primera o segunda en el mes actual
                    'Si la ULT. ACT. fue  "A" Alta o  "R" Reingreso
                    'Si la fecha de ult. movimiento >= fecha de inicio anterior
                    'Si la fecha de ult. movimiento <= fecha fin anterior
                ElseIf Operacion.Trim = "N" Then
                    ' A worker with pay in the previous period, or whose last movement is neither
                    ' "A" nor "R", falls through to the blank-movement test below instead.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And _
                            mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' DayOfYear in DateDiff counts calendar days between the two dates, so
                            ' a rejoin on the 10th with the period starting on the 16th gives 6
                            ' days; the week arguments do not change a day count.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                            ' A movement date later than the current period start would give a
                            ' negative count, so the count is floored at zero.
                            If .Item("DPEND").Total < 0 Then
                                .Item("DPEND").Total = 0
                            End If
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    Else
                        'Si el percibido anterior es 0 
                        'Y el ULTIMO MOVIMNTO es en blanco 
                        'Y Si y solo Si esta dado de ALTA en el periodo actual       
                        '          (cuando la fecha de ingreso esta dentro del pagado anterior)
                        'YA QUE PUEDE SER LA MISMA QUINCENA PERO NO DETERMINA SI ES ALTA O REINGRESO
                        'PUEDEN EXISTIR TRABAJADORES QUE REINGRESAN EN LA MISMA QUINCENA
                        If mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then
                            ' Same date-window rule as above, but keyed on the hire date, for
                            ' workers whose last movement is blank.
                            If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And _
                                mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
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
                ' Pending days are fully taxable: the exempt part is always zero, so Gravado
                ' equals the total, including when both stayed at zero.
                .Item("05").Exento = 0
                .Item("05").Gravado = (.Item("05").Total - .Item("05").Exento)

            End With

        Catch ex As Exception
            ' Any exception is only reported; the totals keep whatever was written before the
            ' error and the caller carries on.
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reimbursement concept 06 is wholly exempt. When not captured, Total is not reset here, so
    ''' the value it had on entry becomes the exempt amount.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPOEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS

                If .Item("06").Capturado Then
                    .Item("06").Total = .Item("06").Cap1
                End If

                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 07 takes its captured amount, otherwise keeps its existing total, and is fully
    ''' taxable.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPOEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS

                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1
                End If

                ' PGR1 is only ever added to, so each call on the same collection adds 07 again;
                ' two calls with 500 raise PGR1 by 1000.
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as 07 for concept 08: captured amount or existing total, added to PGR1 and
    ''' fully taxable.
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPOEXTRA_COLLECTION) As Object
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
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 08A tops concept 31 up to sixteen days of the chosen daily base unless a captured
    ''' amount overrides it; the result is added to PGR2 and is fully taxable.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPOEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                .Item("08A").Total = 0
                With mTRABAJADOR
                    ' The worker's kardex data is loaded on every call, whether or not 08A was
                    ' captured.
                    .LoadKardexBasico()
                End With
                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    ' The base is the UMA daily value when AplicaUma is exactly "SI", otherwise
                    ' the daily minimum wage, times 16 days; a daily base of 250 gives 4000.
                    Dim pSalarioMinimoDf As Double = CDbl(IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 16
                    ' With concept 31 at zero, 08A stays at zero. Otherwise it is the gap: 4000
                    ' minus a 31 total of 3500 gives 500, and a 31 total above the base gives a
                    ' negative amount.
                    If Not .Item("31").Total = 0 Then
                        .Item("08A").Total = pSalarioMinimoDf - .Item("31").Total
                    End If
                End If
                .Item("PGR2").Total += .Item("08A").Total
                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays overtime for the period from the time records: double hours as concept 10, triple hours
    ''' as 11, holidays as 17, rest days as 18 and fixed hours as 10C, and records the exempt parts
    ''' in EX10, EX17 and EX18 before adding those into EXEN. With no time records it returns at
    ''' once and yields Nothing.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPOEXTRA_COLLECTION) As Object
        Dim Desdobla(), Desdobla1(), Desdobla2(), Desdobla3(), Desdobla4() As Double
        Dim ExentosAcum As Double
        Dim MontoAcum As Double

        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Try
            With mPERIODO
                With mCONCEPTOS

                    'Se incializan los totales
                    .Item("10").Total = 0
                    ' Only these three totals are cleared; Cap1, Exento and Gravado of each
                    ' concept, and the 17, 18, 10C, EX17 and EX18 totals, are added to and so
                    ' carry their values on entry.
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0

                    MontoAcum = 0

                    ' ColHrsExt holds one merged record per week, keyed by the week number as
                    ' text.
                    Dim ColHrsExt As New CLS_TIEMPOEXTRA_COLLECTION
                    Dim mTiempoExtra As CLS_TIEMPOEXTRA
                    Dim TiempoExtra As CLS_TIEMPOEXTRA
                    Dim fecto As Integer
                    Dim Sem As Integer = 0
                    For Each TiempoExtra In mCONCEPTOSHrs
                        fecto = fecto + 1

                        ' Records of one week are merged only while they come one after another,
                        ' because Sem holds the previous record's week; input ordered by week
                        ' yields one merged entry per week.
                        If TiempoExtra.Semana <> Sem Then
                            mTiempoExtra = New CLS_TIEMPOEXTRA
                            mTiempoExtra.ClaveConcepto = TiempoExtra.Semana.ToString
                        Else
                            mTiempoExtra = ColHrsExt.Item(TiempoExtra.Semana.ToString)
                        End If

                        mTiempoExtra.DescansoActuales += TiempoExtra.DescansoActuales
                        mTiempoExtra.DescansoAnteriores += TiempoExtra.DescansoAnteriores
                        mTiempoExtra.DescansoTotal += TiempoExtra.DescansoTotal
                        mTiempoExtra.FestivoActual += TiempoExtra.FestivoActual
                        mTiempoExtra.FestivoAnteriores += TiempoExtra.FestivoAnteriores
                        mTiempoExtra.FestivoTotal += TiempoExtra.FestivoTotal
                        mTiempoExtra.HorasExtraActuales += TiempoExtra.HorasExtraActuales
                        mTiempoExtra.HorasExtraAnteriores += TiempoExtra.HorasExtraAnteriores
                        mTiempoExtra.HorasExtraTotales += TiempoExtra.HorasExtraTotales
                        mTiempoExtra.HorasExtra_fijas += TiempoExtra.HorasExtra_fijas

                        mTiempoExtra.ClavePeriodo = TiempoExtra.ClavePeriodo
                        mTiempoExtra.Semana = TiempoExtra.Semana
                        ' A week counts as truncated if any of its records is, and such a week is
                        ' skipped entirely below.
                        mTiempoExtra.IsSemanaTrunca = mTiempoExtra.IsSemanaTrunca Or TiempoExtra.IsSemanaTrunca

                        ' The merged record is added only when it was just created; later records
                        ' of the same week update it in place through the reference fetched from
                        ' the collection.
                        If TiempoExtra.Semana <> Sem Then ColHrsExt.Add(mTiempoExtra)
                        Sem = TiempoExtra.Semana
                    Next
                    Sem = 0
                    ' The exemption base for every week comes from concept 10's Exento_UMA flag:
                    ' the UMA daily value or the daily minimum wage.
                    Dim mUMA_Diario As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    For Each TiempoExtra In ColHrsExt
                        ' The exempt cap is rebuilt for every week: 10 times the base when the
                        ' period category starts with "Q", else 5, so a base of 100 gives 1000 or
                        ' 500. Doubles, holidays, rest days and fixed hours then draw on this one
                        ' cap in that order.
                        Dim mTopeUMA As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                        Dim mTopeDobLes As Double = mUMA_Diario * mTopeUMA
                        'Reinicia el tope de las horas dobles gravadas
                        If TiempoExtra.Semana <> Sem Then
                            MontoAcum = 0
                        End If

                        'Se describosila las horas dobles
                        ExentosAcum = fecto

                        ' Hour limit for double pay: 18 in a "Q" period, else 9.
                        Dim mTopeHrsDobLes As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)

                        ' Hours up to the limit are double and the rest triple: with the Q limit,
                        ' 20 hours give 18 double and 2 triple, while 12 hours in other periods
                        ' give 9 and 3.
                        TiempoExtra.HorasExtraDobles += IIf(TiempoExtra.HorasExtraActuales >= mTopeHrsDobLes, mTopeHrsDobLes, TiempoExtra.HorasExtraActuales)
                        TiempoExtra.HorasExtraTriples += IIf(TiempoExtra.HorasExtraActuales >= mTopeHrsDobLes, TiempoExtra.HorasExtraActuales - mTopeHrsDobLes, 0)

                        ' Truncated weeks pay no overtime and leave the cap, MontoAcum and Sem
                        ' untouched.
                        If Not TiempoExtra.IsSemanaTrunca Then

                            ' The returned slots are 0 pay, 1 exempt part, 2 taxable part and 3
                            ' running exempt sum.
                            Desdobla = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, TiempoExtra.HorasExtraDobles, 0, ExentosAcum, MontoAcum, .Item("10").Exento_UMA)
                            .Item("10").Cap1 += TiempoExtra.HorasExtraDobles
                            .Item("10").Total += Desdobla(0)
                            ' When there are double hours, slot 3 already includes the MontoAcum
                            ' passed in, and MontoAcum grows by that whole value.
                            MontoAcum += Desdobla(3)

                            Dim MontoDobLesG As Double = Desdobla(1)
                            ' If the exempt part reaches the weekly cap, only the cap is exempt
                            ' and nothing is left for later concepts; in this branch the taxable
                            ' part is not added to PGR1.
                            If MontoDobLesG >= mTopeDobLes Then
                                .Item("EX10").Total += mTopeDobLes
                                .Item("10").Exento += mTopeDobLes
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                mTopeDobLes = 0
                            Else
                                ' Below the cap, the whole exempt part counts, the taxable part
                                ' goes to PGR1 and the cap shrinks: 1000 minus 400 leaves 600 for
                                ' holidays and rest days.
                                .Item("EX10").Total += Desdobla(1)
                                .Item("PGR1").Total += Desdobla(2)
                                .Item("10").Exento += Desdobla(1)
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                mTopeDobLes -= Desdobla(1)
                                mTopeDobLes = IIf(mTopeDobLes <= 0, 0, mTopeDobLes)
                            End If
                            ' Triple hours have no exempt part; their full pay goes to PGR1.
                            Desdobla1 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, TiempoExtra.HorasExtraTriples)

                            .Item("11").Cap1 += TiempoExtra.HorasExtraTriples
                            .Item("11").Total += Desdobla1(0)
                            .Item("PGR1").Total += Desdobla1(2)

                            ' Exento of 11 is set to zero each week, so Gravado always equals the
                            ' running triple total.
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                            ' Holiday pay uses concept 17's own Exento_UMA flag and the same slot
                            ' layout as the doubles helper.
                            Desdobla2 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, TiempoExtra.FestivoActual, 0, ExentosAcum, MontoAcum, .Item("17").Exento_UMA)
                            .Item("17").Cap1 += TiempoExtra.FestivoActual
                            .Item("17").Total += Desdobla2(0)
                            MontoAcum += Desdobla2(3)

                            Dim MontoFest As Double = Desdobla2(1)
                            ' And binds tighter than Or, so this branch runs when the exempt part
                            ' reaches the cap, or when cap remains and the week has holiday days
                            ' with a non-zero 17 total. With cap left the full exempt part is
                            ' taken, even past the cap, and the cap drops to zero: 300 against 600
                            ' exempts 300 and leaves none for rest days or fixed hours.
                            If MontoFest >= mTopeDobLes Or mTopeDobLes > 0 And Not .Item("17").Total = 0 And TiempoExtra.FestivoActual > 0 Then
                                If mTopeDobLes > 0 Then
                                    .Item("EX17").Total += Desdobla2(1)
                                    .Item("17").Exento += Desdobla2(1)
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    mTopeDobLes = 0
                                Else
                                    If Not .Item("17").Total = 0 And MontoFest > 0 Then
                                        .Item("EX17").Total += 0
                                        .Item("17").Exento += 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        mTopeDobLes = 0
                                    End If
                                End If
                            ElseIf Not MontoFest = 0 Then
                                .Item("EX17").Total += MontoFest
                                .Item("17").Exento += MontoFest
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                mTopeDobLes -= MontoFest
                                mTopeDobLes = IIf(mTopeDobLes <= 0, 0, mTopeDobLes)
                            Else
                                If Not .Item("17").Total = 0 And MontoFest > 0 Then
                                    .Item("EX17").Total += 0
                                    .Item("17").Exento += 0
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    mTopeDobLes = 0
                                End If
                            End If


                            ' Rest-day pay follows the same pattern with concept 18 and its own
                            ' Exento_UMA flag.
                            Desdobla3 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, TiempoExtra.DescansoActuales, 0, ExentosAcum, MontoAcum, .Item("18").Exento_UMA)
                            .Item("18").Cap1 += TiempoExtra.DescansoActuales
                            .Item("18").Total += Desdobla3(0)
                            MontoAcum += Desdobla3(3)

                            ' The rest-day test uses slot 1, the exempt part. The exempt
                            ' amount added in the middle branch is the same slot 1.
                            Dim MontoDesc As Double = Desdobla3(1)
                            ' An exempt part of 600 against a remaining cap of 400 exempts 400 and
                            ' exhausts the cap.
                            If MontoDesc >= mTopeDobLes And mTopeDobLes > 0 Then
                                .Item("EX18").Total += mTopeDobLes
                                .Item("18").Exento += mTopeDobLes
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                mTopeDobLes = 0
                            ElseIf MontoDesc > 0 And mTopeDobLes > 0 And MontoDesc < mTopeDobLes Then
                                .Item("EX18").Total += Desdobla3(1)
                                .Item("18").Exento += Desdobla3(1)
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                mTopeDobLes -= Desdobla3(1)
                                mTopeDobLes = IIf(mTopeDobLes <= 0, 0, mTopeDobLes)
                            ElseIf Not .Item("18").Total = 0 And MontoDesc >= 0 Then
                                .Item("EX18").Total += 0
                                .Item("18").Exento += 0
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                mTopeDobLes = 0
                            End If

                            'HORAS EXTRA FIJA
                            Desdobla4 = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, TiempoExtra.HorasExtra_fijas, 0, ExentosAcum, MontoAcum, .Item("10C").Exento_UMA)
                            .Item("10C").Cap1 += TiempoExtra.HorasExtra_fijas
                            .Item("10C").Total += Desdobla4(0)
                            ' Unlike the other helpers, MontoAcum grows by slot 1 here; in the
                            ' fixed-hours helper slot 3 always equals slot 1.
                            MontoAcum += Desdobla4(1)

                            Dim MontoDesc4 As Double = Desdobla4(1)
                            If MontoDesc4 >= mTopeDobLes And mTopeDobLes > 0 Then
                                ' Exempt fixed-hour pay is recorded in EX10 together with the
                                ' doubles, not under a code of its own.
                                .Item("EX10").Total += mTopeDobLes
                                .Item("10C").Exento += mTopeDobLes
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                mTopeDobLes = 0
                            ElseIf MontoDesc4 > 0 And mTopeDobLes > 0 And MontoDesc4 < mTopeDobLes Then
                                .Item("EX10").Total += Desdobla4(1)
                                .Item("10C").Exento += Desdobla4(1)
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                mTopeDobLes -= Desdobla4(1)
                                mTopeDobLes = IIf(mTopeDobLes <= 0, 0, mTopeDobLes)
                            ElseIf Not .Item("10C").Total = 0 And MontoDesc4 >= 0 Then
                                .Item("EX10").Total += 0
                                .Item("10C").Exento += 0
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                mTopeDobLes = 0
                            End If

                            ' Sem records the last paid week so the next week restarts MontoAcum.
                            Sem = TiempoExtra.Semana
                        End If
                    Next

                    ' EXEN collects the three exempt totals; EX17 and EX18 are not cleared in this
                    ' routine, so any value they held on entry is included too.
                    .Item("EXEN").Total += .Item("EX10").Total
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Triple-time pay is the daily wage over 8 hours, times 3, per hour: a daily wage of 400 and 2
    ''' hours give 300. Slots 0 and 2 hold it, so it is all taxable; slots 1 and 3 stay zero, as
    ''' every slot does for hours of zero or less. After an exception the function returns Nothing.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim mHorasExtras(3) As Double

        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    mHorasExtras(0) = (.SueldoDiario / 8) * 3 * Horas
                    mHorasExtras(2) = mHorasExtras(0)
                    mHorasExtras(2) = mHorasExtras(0)
                End If
            End With
            Return mHorasExtras

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Splits double-time pay into exempt and taxable parts against a cap of 10 (Q periods) or 5
    ''' times the UMA or minimum-wage base, then limits the exempt part by what AcumEx has already
    ''' used. All five slots stay zero when Hours is not positive.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim mHorasExtras(4) As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    If Horas > 0 Then
                        Dim mUMA_Diario As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim mTopeUMA As Double = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                        Dim mTopeDobLes As Double = mUMA_Diario * mTopeUMA
                        ' Daily wage over 8, doubled, per hour: 400 and 10 hours give 1000.
                        mHorasExtras(0) = ((mTRABAJADOR.SueldoDiario / 8) * 2) * Horas

                        ' A worker earning the daily minimum wage or less gets the whole amount
                        ' exempt and nothing taxable.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then

                            mHorasExtras(1) = mHorasExtras(0)
                            mHorasExtras(3) = mHorasExtras(0)

                        ElseIf (mHorasExtras(0) / 2) <= mTopeDobLes Then

                            ' Otherwise half the pay is exempt while that half fits the cap; with
                            ' a base of 100 in a Q period the cap is 1000, so 1000 of pay splits
                            ' into 500 exempt and 500 taxable.
                            mHorasExtras(1) = (mHorasExtras(0) / 2)
                            mHorasExtras(2) = (mHorasExtras(0) / 2)
                            mHorasExtras(3) = (mHorasExtras(0) / 2)

                        Else

                            ' When half exceeds the cap, the cap is exempt and the rest taxable:
                            ' 3000 of pay gives 1000 and 2000.
                            mHorasExtras(1) = mTopeDobLes
                            mHorasExtras(2) = (mHorasExtras(0) - mTopeDobLes)
                            mHorasExtras(3) = mTopeDobLes

                        End If

                        ' The earlier exempt sum plus this share may not pass the cap: with AcumEx
                        ' 700 and a share of 500 against 1000, the exempt part becomes 300 and
                        ' slot 3 becomes 1000. Slot 2 keeps the value set above.
                        If AcumEx + mHorasExtras(3) > mTopeDobLes Then
                            mHorasExtras(1) = (mTopeDobLes - AcumEx)
                            If mHorasExtras(1) < 0 Then
                                mHorasExtras(1) = 0
                            End If
                            mHorasExtras(3) = mTopeDobLes
                        Else
                            mHorasExtras(3) = AcumEx + mHorasExtras(3)
                        End If

                    End If
                End With
            End With
            Return mHorasExtras

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fixed-overtime split with the same three cases as the doubles helper, but the cap is always
    ''' 5 times the chosen base and no earlier exempt sum is applied.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim mHorasExtras(4) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    Dim mTopeDobLes As Double = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5
                    ' The daily wage is divided by 7 here rather than 8: 350 and 3 hours give 300,
                    ' of which half is 150.
                    mHorasExtras(0) = ((.SueldoDiario / 7) * 2) * Horas

                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then

                        mHorasExtras(1) = mHorasExtras(0)
                        mHorasExtras(3) = mHorasExtras(0)

                    ElseIf (mHorasExtras(0) / 2) <= mTopeDobLes Then

                        mHorasExtras(1) = (mHorasExtras(0) / 2)
                        mHorasExtras(2) = (mHorasExtras(0) / 2)
                        mHorasExtras(3) = (mHorasExtras(0) / 2)

                    Else

                        mHorasExtras(1) = mTopeDobLes
                        mHorasExtras(2) = (mHorasExtras(0) - mTopeDobLes)
                        mHorasExtras(3) = mTopeDobLes

                    End If

                End If
            End With
            ' In every case slot 3 equals slot 1, which is why the caller adds slot 1 to
            ' MontoAcum.
            Return mHorasExtras

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try

    End Function

#End Region

End Class
