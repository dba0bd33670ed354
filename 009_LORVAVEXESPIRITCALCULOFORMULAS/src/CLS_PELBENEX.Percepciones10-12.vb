Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.BaseDeDatos
Imports System.Math
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_PELBENEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Hours go into Cap1, gross into Total, and the split into Exento and Gravado of concepts 10,
    ''' 11, 17, 18 and 10C, with running exempt sums kept in EX10, EX17, EX18 and EXEN and the
    ''' triple-hour gross added to PGR1. Only the totals of 10, EX10 and 11 are zeroed here; every
    ''' other figure adds onto whatever value it holds on entry. A null record collection makes the
    ''' call do nothing, and no value is returned.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mCONCEPTOHrs As CLS_TIEMPoEXTRA
        Dim mSemanaMayor As CLS_TIEMPoEXTRA
        Dim mSemanaTrunca As CLS_TIEMPoEXTRA_COLLECTION
        Dim mRESULT() As Double
        Dim mRESULT1() As Double
        Dim mRESULT2() As Double
        Dim mRESULT3() As Double
        Dim mRESULT4() As Double
        Dim nEXENTOS As Integer
        Dim AcumEx As Double
        Dim ES_MENOR As Integer
        Dim wEx As Double
        Dim maxHrsEx As Double
        Dim ContadorPeriodo As Double
        Dim nHorasExtras As Integer
        Dim nSemana As Integer
        Dim nSemanaAnt As Integer
        Dim MaximoExentoSemanaMayor, cont As Integer
        Dim montoExentoImportante, mayor, mayorexento, gravadoSemanaMayor, mMontoExentoDoble As Double
        Dim mHrsExtraDobles, mHrsExtraTriples, mFestivos As Double
        Dim mGravadoLibre As Double
        Dim mExentoLibre As Double
        Dim mCMayor As CLS_CONCEPTO
        Dim mCMayorPERIODO As CLS_PERIODO
        Dim mCMayorsemana As CLS_TIEMPoEXTRA
        Dim Exentoconceptos2 As Double
        Dim Exentada, contadorsemanames As Integer
        Dim auxopera3 As Double

        If Not mCONCEPTOSHrs Is Nothing Then


            Try
                With mCONCEPTOS

                    ' Zeroing EX10 here also discards any exempt amount that other procedures,
                    ' such as p_10B_HorasDoblesCapturadas, added to it before this call.
                    .Item("10").Total = 0.0
                    .Item("EX10").Total = 0.0

                    .Item("11").Total = 0.0

                    AcumEx = 0.0
                    ' mSemanaTrunca receives one merged record per week, keyed by the week number
                    ' as text.
                    mSemanaTrunca = New CLS_TIEMPoEXTRA_COLLECTION

                    'Agrupando periodos por semana (Horas extras)
                    Dim auxsem = 0

                    ' A record merges only with the records just before it that share its week, so
                    ' the input must arrive ordered by week. auxsem ends as the count of raw
                    ' records, not of weeks. Because nSemanaAnt starts at 0, the first record
                    ' opens a new group only if its week is not 0.
                    For Each mCONCEPTOHrs In mCONCEPTOSHrs
                        auxsem = auxsem + 1

                        '-------------------------------------------------------------------------
                        'PRIMERA VEZ QUE EJECUTA COLECCION DE SEMANAS

                        If mCONCEPTOHrs.Semana <> nSemanaAnt Then

                            ' A change of week starts a fresh accumulator. The Else branch fetches
                            ' the accumulator already stored for the current week so the record
                            ' can add onto it.
                            mSemanaMayor = New CLS_TIEMPoEXTRA
                            mSemanaMayor.ClaveConcepto = mCONCEPTOHrs.Semana.ToString()


                        Else
                            '-------------------------------------------------------------------------
                            '2da VEZ QUE EJECUTA, YA TIENE EL CONTEO DE SEMANA

                            mSemanaMayor = mSemanaTrunca(mCONCEPTOHrs.Semana.ToString())
                        End If

                        'DESCANSO 
                        mSemanaMayor.DescansoActuales = mSemanaMayor.DescansoActuales + mCONCEPTOHrs.DescansoActuales
                        mSemanaMayor.DescansoAnteriores = mSemanaMayor.DescansoAnteriores + mCONCEPTOHrs.DescansoAnteriores
                        mSemanaMayor.DescansoTotal = mSemanaMayor.DescansoTotal + mCONCEPTOHrs.DescansoTotal
                        'FESTIVO
                        mSemanaMayor.FestivoActual = mSemanaMayor.FestivoActual + mCONCEPTOHrs.FestivoActual
                        mSemanaMayor.FestivoAnteriores = mSemanaMayor.FestivoAnteriores + mCONCEPTOHrs.FestivoAnteriores
                        mSemanaMayor.FestivoTotal = mSemanaMayor.FestivoTotal + mCONCEPTOHrs.FestivoTotal
                        'HRS_EXTRAS
                        mSemanaMayor.HorasExtraActuales = mSemanaMayor.HorasExtraActuales + mCONCEPTOHrs.HorasExtraActuales
                        mSemanaMayor.HorasExtraAnteriores = mSemanaMayor.HorasExtraAnteriores + mCONCEPTOHrs.HorasExtraAnteriores
                        mSemanaMayor.HorasExtraTotales = mSemanaMayor.HorasExtraTotales + mCONCEPTOHrs.HorasExtraTotales

                        mSemanaMayor.HorasExtra_fijas = mSemanaMayor.HorasExtra_fijas + mCONCEPTOHrs.HorasExtra_fijas
                        ' A week counts as truncated if any one of its records is truncated, and
                        ' that later keeps the whole week out of pricing.
                        mSemanaMayor.IsSemanaTrunca = mSemanaMayor.IsSemanaTrunca Or mCONCEPTOHrs.IsSemanaTrunca


                        ' The period key and the week come from the last record merged into the
                        ' group.
                        mSemanaMayor.ClavePeriodo = mCONCEPTOHrs.ClavePeriodo
                        mSemanaMayor.Semana = mCONCEPTOHrs.Semana

                        ' The accumulator is stored once, on the week's first record; the later
                        ' records of that week add onto the object fetched back from the
                        ' collection.
                        If mCONCEPTOHrs.Semana <> nSemanaAnt Then mSemanaTrunca.Add(mSemanaMayor)



                        nSemanaAnt = mCONCEPTOHrs.Semana

                    Next
                    ' The reset makes the pricing loop treat its first week as new, so AcumEx
                    ' starts from zero.
                    nSemanaAnt = 0

                    ' wEx is the daily reference amount. It is the UMA daily value when concept 10
                    ' is flagged Exento_UMA, and the minimum wage otherwise.
                    wEx = If(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    For Each mCONCEPTOHrs In mSemanaTrunca
                        ' auxopera3 is the week's shared exempt budget of five daily references,
                        ' e.g. 5 × 100 = 500. It is refilled for every grouped week and then
                        ' consumed, in order, by double hours, holidays, rest days and fixed
                        ' overtime.
                        auxopera3 = wEx * 5

                        If mCONCEPTOHrs.Semana <> nSemanaAnt Then
                            ' AcumEx restarts at zero only when the week differs from the last
                            ' week that was priced.
                            AcumEx = 0.0
                        End If

                        ' Every week passes the total raw-record count as its exempt multiplier.
                        ' Only SUB_DESCANSO_ scales its cap by this value, because SUB_FESTIVO_
                        ' computes its own count.
                        ContadorPeriodo = auxsem
                        ' The first 9 actual overtime hours are paid double and any hours beyond 9
                        ' are paid triple, e.g. 12 hours gives 9 double and 3 triple. The split is
                        ' added onto the group's existing double and triple counts.
                        nHorasExtras = 9
                        mCONCEPTOHrs.HorasExtraDobles = mCONCEPTOHrs.HorasExtraDobles + If(mCONCEPTOHrs.HorasExtraActuales >= nHorasExtras, nHorasExtras, mCONCEPTOHrs.HorasExtraActuales)
                        mCONCEPTOHrs.HorasExtraTriples = mCONCEPTOHrs.HorasExtraTriples + If(mCONCEPTOHrs.HorasExtraActuales >= nHorasExtras, mCONCEPTOHrs.HorasExtraActuales - nHorasExtras, 0)

                        ' Truncated weeks are skipped entirely: they get no pay and no exempt, and
                        ' nSemanaAnt is left unchanged.
                        If Not mCONCEPTOHrs.IsSemanaTrunca Then
                            '---------------------------------------------------------------------------------------
                            '..HORAS dobles
                            '---------------------------------------------------------------------------------------
                            mRESULT = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mCONCEPTOHrs.HorasExtraDobles, 0, ContadorPeriodo, AcumEx, .Item("10").Exento_UMA)

                            'Calcula el exento en horas dobles 
                            .Item("10").Cap1 = .Item("10").Cap1 + mCONCEPTOHrs.HorasExtraDobles
                            ' Element 0 of the result is the gross double pay. Element 1 is its
                            ' exempt half, capped at five daily references.
                            .Item("10").Total = .Item("10").Total + mRESULT(0)
                            AcumEx = AcumEx + mRESULT(1) 'Acumulado Exento de Horas Dobles
                            'Se valida contra el exento debido
                            mHrsExtraDobles = mRESULT(1)

                            ' Double hours draw on the budget first. If their exempt reaches the
                            ' budget, only the budget is exempted and the budget is used up, e.g.
                            ' budget 500 and exempt 500 add 500 to EX10 and leave a budget of 0.
                            If mHrsExtraDobles >= auxopera3 Then

                                .Item("EX10").Total = .Item("EX10").Total + auxopera3
                                .Item("10").Exento = .Item("10").Exento + auxopera3
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                auxopera3 = 0.0

                            Else


                                ' Otherwise the whole exempt is granted and taken off the budget,
                                ' e.g. an exempt of 300 leaves 200 for the later concepts. The
                                ' clamp keeps the budget from going negative. Nothing is granted
                                ' while concept 10's running total is not positive.
                                If .Item("10").Total > 0 Then


                                    .Item("EX10").Total = .Item("EX10").Total + mRESULT(1)
                                    .Item("10").Exento = .Item("10").Exento + mRESULT(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                                    auxopera3 = auxopera3 - mRESULT(1)
                                    auxopera3 = If(auxopera3 <= 0, 0, auxopera3)

                                End If



                            End If


                            '-----------------------------------------------------------------
                            '... horas triples
                            '------------------------------------------------------------------
                            mRESULT2 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mCONCEPTOHrs.HorasExtraTriples)

                            ' Triple hours take no share of the budget and are wholly taxable.
                            ' Their gross also reaches PGR1 through element 2 of the helper
                            ' result, and the Exento of concept 11 is set back to 0 for every
                            ' week.
                            .Item("11").Cap1 = .Item("11").Cap1 + mCONCEPTOHrs.HorasExtraTriples
                            .Item("11").Total = .Item("11").Total + mRESULT2(0)
                            .Item("PGR1").Total = .Item("PGR1").Total + mRESULT2(2)

                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                            '----------------------------------------------------------------------------------------------------------------------------------------------
                            ' .. FESTIVO
                            '-----------------------------------------------------------------------------------------------------------------------------------------------
                            mRESULT3 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOHrs.FestivoActual, 0, ContadorPeriodo, AcumEx, .Item("17").Exento_UMA)

                            ' Holiday days and holiday pay accumulate into concept 17. The helper
                            ' caps the exempt for each started day worked (see SUB_FESTIVO_).
                            .Item("17").Cap1 = .Item("17").Cap1 + mCONCEPTOHrs.FestivoActual
                            .Item("17").Total = .Item("17").Total + mRESULT3(0)


                            AcumEx = AcumEx + mRESULT3(1)
                            mFestivos = mRESULT3(1)

                            'Cuando el exento es mayor o igual que el exento debido
                            If mFestivos >= auxopera3 And auxopera3 > 0 Then


                                ' Holiday exempt is granted only while budget remains. It receives
                                ' the remaining budget when its exempt covers it, or its full
                                ' exempt when that is smaller, and the budget shrinks by the
                                ' amount granted.
                                .Item("EX17").Total = .Item("EX17").Total + auxopera3
                                .Item("17").Exento = .Item("17").Exento + auxopera3
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                auxopera3 = 0
                                'Cuando el exento debido sea mayor que el generado 
                            ElseIf mFestivos > 0 And auxopera3 > 0 And mFestivos < auxopera3 Then


                                .Item("EX17").Total = .Item("EX17").Total + mRESULT3(1)
                                .Item("17").Exento = .Item("17").Exento + mRESULT3(1)
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                auxopera3 = auxopera3 - mRESULT3(1)
                                auxopera3 = If(auxopera3 <= 0, 0, auxopera3)
                            ' Once the budget is spent, holiday pay gets no exempt share. Its
                            ' taxable part is simply recomputed from the larger Total.
                            ElseIf .Item("17").Total <> 0 And mFestivos > 0 Then

                                .Item("EX17").Total = .Item("EX17").Total + 0
                                .Item("17").Exento = .Item("17").Exento + 0
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            End If


                            '----------------------------------------------------------------------------------------------------------------------------------------------
                            ' ..  DESCANSO
                            '-----------------------------------------------------------------------------------------------------------------------------------------------
                            mRESULT4 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOHrs.DescansoActuales, 0, ContadorPeriodo, AcumEx, .Item("18").Exento_UMA)
                            ' The exempt cap that SUB_DESCANSO_ returns scales with
                            ' ContadorPeriodo, the raw-record count, not with the number of rest
                            ' days worked.
                            .Item("18").Cap1 = .Item("18").Cap1 + mCONCEPTOHrs.DescansoActuales
                            .Item("18").Total = .Item("18").Total + mRESULT4(0)


                            AcumEx = AcumEx + mRESULT4(1)
                            mFestivos = mRESULT4(1)

                            'Si el exento generado cubre el exento debido se cumple la primer condicion
                            If mFestivos >= auxopera3 And auxopera3 > 0 Then


                                ' Rest days follow the holiday rule: they receive the remaining
                                ' budget when their exempt covers it, or else their full exempt,
                                ' with the budget reduced by what was granted.
                                .Item("EX18").Total = .Item("EX18").Total + auxopera3
                                .Item("18").Exento = .Item("18").Exento + auxopera3
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento


                                auxopera3 = 0
                            ElseIf mFestivos > 0 And auxopera3 > 0 And mFestivos < auxopera3 Then
                                .Item("EX18").Total = .Item("EX18").Total + mRESULT4(1)
                                .Item("18").Exento = .Item("18").Exento + mRESULT4(1)
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                auxopera3 = auxopera3 - mRESULT4(1)
                                auxopera3 = If(auxopera3 <= 0, 0, auxopera3)
                            ' Unlike the holiday branch, this one also accepts zero rest-day
                            ' exempt, and it zeroes the budget only when rest-day exempt was
                            ' generated. So once rest-day pay exists and the budget is spent,
                            ' fixed overtime gets no exempt share this week.
                            ElseIf .Item("18").Total <> 0 And mFestivos >= 0 Then

                                .Item("EX18").Total = .Item("EX18").Total + 0
                                .Item("18").Exento = .Item("18").Exento + 0
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                auxopera3 = If(mFestivos > 0, 0, auxopera3)
                            End If

                            '------------------------------------------------------------------------------------------------------------
                            ' ...... HORAS EXTRAS FIJAS
                            '--------------------------------------------------------------------------------------------------------------


                            mRESULT1 = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, mCONCEPTOHrs.HorasExtra_fijas, 0, ContadorPeriodo, AcumEx, .Item("10C").Exento_UMA)


                            ' Fixed overtime draws on the budget last. Its exempt is counted in
                            ' EX10, the same total that holds the double-hour exempt.
                            .Item("10C").Cap1 = .Item("10C").Cap1 + mCONCEPTOHrs.HorasExtra_fijas
                            .Item("10C").Total = .Item("10C").Total + mRESULT1(0)


                            AcumEx = AcumEx + mRESULT1(1)
                            mFestivos = mRESULT1(1)

                            'Si el exento generado cubre el exento debido se cumple la primer condicion
                            If mFestivos >= auxopera3 And auxopera3 > 0 Then


                                .Item("EX10").Total = .Item("EX10").Total + auxopera3
                                .Item("10C").Exento = .Item("10C").Exento + auxopera3
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento


                                auxopera3 = 0
                            ElseIf mFestivos > 0 And auxopera3 > 0 And mFestivos < auxopera3 Then
                                .Item("EX10").Total = .Item("EX10").Total + mRESULT1(1)
                                .Item("10C").Exento = .Item("10C").Exento + mRESULT1(1)
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                auxopera3 = auxopera3 - mRESULT1(1)
                                auxopera3 = If(auxopera3 <= 0, 0, auxopera3)
                            ElseIf .Item("10C").Total <> 0 And mFestivos >= 0 Then

                                .Item("EX10").Total = .Item("EX10").Total + 0
                                .Item("10C").Exento = .Item("10C").Exento + 0
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                ' In this last branch the budget is cleared even when fixed
                                ' overtime generated no exempt.
                                auxopera3 = 0
                            End If

                            ' nSemanaAnt is recorded only for weeks that were priced, and it
                            ' controls the AcumEx reset at the top of the loop.
                            nSemanaAnt = mCONCEPTOHrs.Semana

                        End If

                    Next
                    ' EXEN gathers the three exempt totals, and EX10 already includes the
                    ' fixed-overtime share. EXEN is not reset here, so it adds onto its value on
                    ' entry.
                    .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX10").Total
                    .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX17").Total
                    .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX18").Total

                End With

            Catch ex As Exception
                ' An exception stops the processing of all later weeks, while the amounts already
                ' written stay in the collection.
                MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
            End Try
        End If
    End Function

    ''' <summary>
    ''' Prices triple overtime as the daily salary over 8 hours, times 3, times the hours; e.g. a
    ''' salary of 400 and 2 hours gives 400 / 8 × 3 × 2 = 300. Elements 0 and 2 both hold that gross
    ''' and elements 1 and 3 stay 0, so no exempt is produced. Zero or negative hours return all
    ''' zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim mRESULT(3) As Double
        Try
            With mTRABAJADOR

                If Horas > 0 Then
                    mRESULT(0) = .SueldoDiario / 8 * 3 * Horas
                    mRESULT(2) = mRESULT(0)


                    mRESULT(2) = mRESULT(0)


                End If

                Return mRESULT
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices double overtime as the daily salary over 8 hours, times 2, times the hours, and
    ''' exempts half of that up to five daily references. E.g. a salary of 400 and 6 hours gives a
    ''' gross of 600 and a half of 300; with a reference of 100 the cap is 500, so the exempt is 300
    ''' and the taxable part 300. At 12 hours the gross is 1200 and the half of 600 exceeds 500,
    ''' giving an exempt of 500 and a taxable part of 700. Element 3 repeats the exempt, and hours
    ''' of zero or less return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim mRESULT(4) As Double
        Dim mExentoU As Double

        Try
            With mTRABAJADOR

                If Horas > 0 Then
                    mExentoU = If(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5

                    mRESULT(0) = .SueldoDiario / 8 * 2 * Horas

                    If mRESULT(0) / 2 <= mExentoU Then
                        mRESULT(1) = mRESULT(0) / 2
                        mRESULT(2) = mRESULT(0) / 2
                        mRESULT(3) = mRESULT(0) / 2
                    Else
                        mRESULT(1) = mExentoU
                        mRESULT(2) = mRESULT(0) - mExentoU

                        mRESULT(3) = mExentoU

                    End If

                End If
                Return mRESULT
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_P_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same half-and-cap split as double hours, but the hourly rate divides the daily
    ''' salary by 7; e.g. a salary of 350 and 4 hours gives 350 / 7 × 2 × 4 = 400 gross and, with a
    ''' cap of 500, an exempt of 200 and a taxable part of 200.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim mRESULT(4) As Double
        Dim mExentoU As Double
        Try
            With mTRABAJADOR

                If Horas > 0 Then


                    mExentoU = If(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5
                    mRESULT(0) = .SueldoDiario / 7 * 2 * Horas

                    If mRESULT(0) / 2 <= mExentoU Then
                        mRESULT(1) = mRESULT(0) / 2
                        mRESULT(2) = mRESULT(0) / 2
                        mRESULT(3) = mRESULT(0) / 2
                    Else
                        mRESULT(1) = mExentoU
                        mRESULT(2) = mRESULT(0) - mExentoU

                        mRESULT(3) = mExentoU

                    End If


                End If
                Return mRESULT
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Prices rest days worked at twice the daily salary per day. The exempt is half of that,
    ''' capped at five daily references times nExentos; e.g. a salary of 400, 1 day, a reference of
    ''' 100 and nExentos 3 give a gross of 800, a half of 400 and a cap of 1500, so the exempt is
    ''' 400. With nExentos 0 the cap is 0 and the whole gross is taxable.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim mRESULT(4) As Double
        Dim mExentoU As Double
        Try
            With mTRABAJADOR

                If Dias > 0 Then
                    mExentoU = If(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * nExentos
                    mRESULT(0) = .SueldoDiario * 2 * Dias

                    If mRESULT(0) / 2 <= mExentoU Then
                        mRESULT(1) = mRESULT(0) / 2
                        mRESULT(2) = mRESULT(0) / 2
                        mRESULT(3) = mRESULT(0) / 2
                    Else
                        mRESULT(1) = mExentoU
                        mRESULT(2) = mRESULT(0) - mExentoU

                        mRESULT(3) = mExentoU

                    End If

                End If
                Return mRESULT
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices holidays worked at twice the daily salary per day, with the exempt capped at five
    ''' daily references for each started day. The nExentos passed in is replaced by the day count
    ''' rounded up.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim mRESULT(4) As Double
        Dim mExentoU As Double, acumulador, mExentoD As Double
        Try
            With mTRABAJADOR

                If Dias > 0 Then

                    Dim exentoUmaF As Double = If(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' For example, both 1.5 days and 2 days give 2 exempt units. With a salary of
                    ' 400 and a reference of 100, 1.5 days gives a gross of 1200, a half of 600
                    ' and a cap of 1000, so the exempt is 600.
                    nExentos = If(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))

                    mExentoU = exentoUmaF * 5 * nExentos
                    mRESULT(0) = .SueldoDiario * 2 * Dias

                    If mRESULT(0) / 2 <= mExentoU Then
                        mRESULT(1) = mRESULT(0) / 2
                        mRESULT(2) = mRESULT(0) / 2
                        mRESULT(3) = mRESULT(0) / 2
                    Else
                        mRESULT(1) = mExentoU
                        mRESULT(2) = mRESULT(0) - mExentoU

                        mRESULT(3) = mExentoU
                    End If

                End If
                Return mRESULT
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Treats the captured Cap1 as an amount and makes all of it taxable. Exento and Gravado are
    ''' cleared first, so a concept that was not captured ends with both at zero while its Total
    ''' keeps its value on entry.
    ''' </summary>
    Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mGravadoDiario As Double
        Try

            With mCONCEPTOS
                mGravadoDiario = If(.Item("10A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                .Item("10A").Exento = 0
                .Item("10A").Gravado = 0
                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If
                ' Any nonzero Total, negative ones included, converts to True here. The EX10 line
                ' then adds the zero exempt.
                If (.Item("10A").Total) Then
                    .Item("10A").Exento = 0
                    .Item("10A").Gravado = .Item("10A").Total

                    .Item("EX10").Total = .Item("EX10").Total + .Item("10A").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Splits a captured double-overtime amount: it is fully exempt when the worker's daily salary
    ''' does not exceed the daily reference, and otherwise half is exempt up to five references.
    ''' E.g. an amount of 1200 and a reference of 100 give a cap of 500 and a half of 600, so the
    ''' exempt is 500 and the taxable part 700.
    ''' </summary>
    Function p_10B_HorasDoblesCapturadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mGravadoDiario As Double
        Dim mExento As Double
        Try
            With mCONCEPTOS

                mGravadoDiario = If(.Item("10B").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                mExento = mGravadoDiario * 5 * 1

                .Item("10B").Exento = 0
                .Item("10B").Gravado = 0
                If .Item("10B").Capturado Then
                    .Item("10B").Total = .Item("10B").Cap1
                    If mTRABAJADOR.SueldoDiario <= mGravadoDiario Then
                        .Item("10B").Exento = .Item("10B").Total
                        .Item("10B").Gravado = 0
                    Else
                        If .Item("10B").Total / 2 <= mExento Then
                            .Item("10B").Exento = .Item("10B").Total / 2
                            .Item("10B").Gravado = .Item("10B").Total / 2
                        Else
                            .Item("10B").Exento = mExento
                            .Item("10B").Gravado = .Item("10B").Total - mExento
                        End If
                    End If
                    ' p_10_HORAS_EXTRAS_ zeroes EX10 on entry, so an amount added here before that
                    ' call is lost. Unlike 10C, this does not add to EXEN.
                    .Item("EX10").Total = .Item("EX10").Total + .Item("10B").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_10B_HorasDoblesCapturadas : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' When captured, Cap1 is read as hours and priced at twice the salary over seven, e.g. 4 hours
    ''' at a salary of 350 gives 400. This replaces any 10C Total built by p_10_HORAS_EXTRAS_.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mGravadoDiario As Double
        Dim mExento As Double
        Try
            With mCONCEPTOS
                If .Item("10C").Capturado Then

                    .Item("10C").Total = .Item("10C").Cap1 * (mTRABAJADOR.SueldoDiario / 7) * 2

                    .Item("10C").Exento = 0
                    .Item("10C").Gravado = 0
                    mGravadoDiario = If(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    mExento = mGravadoDiario * 5

                    ' Uses the same salary test and half-and-cap split as 10B. A zero Total leaves
                    ' both Exento and Gravado at 0.
                    If .Item("10C").Total Then
                        If mTRABAJADOR.SueldoDiario <= mGravadoDiario Then
                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0
                        Else
                            If .Item("10C").Total / 2 <= mExento Then
                                .Item("10C").Exento = .Item("10C").Total / 2
                                .Item("10C").Gravado = .Item("10C").Total / 2
                            Else
                                .Item("10C").Exento = mExento
                                .Item("10C").Gravado = .Item("10C").Total - mExento
                            End If
                            ' If the double, holiday and rest-day exempts together already exceed
                            ' one weekly cap, fixed overtime gets no exempt; e.g. 300 + 250 = 550
                            ' > 500 makes the whole 400 taxable. The comparison uses a single cap
                            ' however many weeks those exempts cover.
                            If .Item("10").Exento + .Item("17").Exento + .Item("18").Exento > mExento Then
                                .Item("10C").Exento = 0
                                .Item("10C").Gravado = .Item("10C").Total
                            End If
                        End If

                        ' The exempt goes into EX10 and also straight into EXEN.
                        .Item("EX10").Total = .Item("EX10").Total + .Item("10C").Exento
                        .Item("EXEN").Total = .Item("EXEN").Total + .Item("10C").Exento

                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured triple-hour amount becomes the Total and is entirely taxable; Exento keeps
    ''' whatever value it had on entry.
    ''' </summary>
    Function p_11A_HorasTriplesCapturadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mGravadoDiario As Double

        Try

            With mCONCEPTOS
                mGravadoDiario = If(.Item("11A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                If .Item("11A").Capturado Then
                    .Item("11A").Total = .Item("11A").Cap1
                    .Item("11A").Gravado = .Item("11A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_11A_HorasTriplesCapturadas : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Cap1 counts days, which are multiplied by the daily salary, and Cap2 is a flat amount added
    ''' on top; e.g. 3 days at 400 plus 150 gives 1350. When Cap1 is 0, the Total held on entry is
    ''' kept and Cap2 is still added to it, so the result depends on what Total held before the
    ''' call.
    ''' </summary>
    Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("12").Cap1 <> 0 Then
                        .Item("12").Total = .Item("12").Cap1 * mTRABAJADOR.SueldoDiario
                    End If

                    .Item("12").Total = .Item("12").Total + .Item("12").Cap2

                    ' The advance is added to PGR1 and is wholly taxable.
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("12").Total
                    .Item("12").Exento = 0
                    .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try

    End Function

End Class
