' Computes payroll earning concepts for one worker and writes each concept's Total, Exento and
' Gravado into the shared CLS_COLLECTION_CONCEPTOS, while adding into the running accumulators
' "PGR1" and "EXEN". Most methods read captured quantities from Cap1/Cap2 and scale them by the
' worker's SueldoDiario. p_10_HORAS_EXTRAS_ groups overtime records by week, splits hours into
' doubles and triples, and prices them through the private SUB_ helpers. Those helpers return an
' array of amount, exempt, taxable and running exempt total. The exempt cap is a multiple of the
' minimum wage from MOD_FUNCIONES.GetSalarioMinimo_, and one accumulated exempt figure is threaded
' through successive helper calls so the cap is shared. Each method catches any exception, shows a
' MessageBox and returns, leaving the collection partly updated.
Option Explicit On
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports CLS_CONCEPTO = LORVAVEX.ZALBENO.CLS_PROPERTY_CONCEPTO

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_TALVIVEL
    Implements I_FORMULARIO

	''' <summary>
	''' Prices concept "08" at twice the daily wage per captured unit plus Cap2, e.g. Cap1 1,
	''' SueldoDiario 300, Cap2 50 gives 1*600+50 = 650; the whole amount is taxable.
	''' </summary>
	Public Function p_08_DescDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS
                ' When not captured, Total keeps whatever value it already held, and that value is
                ' still added to PGR1 and treated as taxable below.
                If .Item("08").Capturado = True Then
                    .Item("08").Total = (.Item("08").Cap1 * (mTRABAJADOR.SueldoDiario * 2)) + .Item("08").Cap2
                End If


                ' PGR1 accumulates across every method in the class, so each method must run only
                ' once per calculation or its amount is counted twice.
                .Item("PGR1").Total += .Item("08").Total

                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento


            End With

        Catch ex As Exception
            MessageBox.Show("p_08_DescDespensa_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Aggregates overtime records per week, splits each week's hours into doubles (first 9) and
    ''' triples (the rest), then prices doubles, triples, worked holidays ("17") and worked rest
    ''' days ("18"). The results go into concepts 10, 11, 17 and 18, their exempt mirrors
    ''' EX10/EX17/EX18, and PGR1 and EXEN. Nothing runs when the hours collection is Nothing.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                  , ByVal mPERIODO As CLS_PERIODO _
                                                  , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                  , ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTEXTRA, mTEX_WEEK As CLS_TIEMPoEXTRA
        Dim mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
        Dim mHEX As Double() 'Monto, exento, grab., monto total
        Dim mFEST As Double()
        Dim mDESC As Double()
        Dim mTRIPLES As Double()

        Dim mCX As Integer
        Dim mFACTORx, WAcumEx As Double
        Dim mWeek As Integer

        ' The Try sits inside this check, so a Nothing collection skips the method silently with
        ' no message.
        If Not mCONCEPTOSHrs Is Nothing Then
            Try

                With mCONCEPTOS
                    ' Only the totals of 10, EX10 and 11 are reset; the Cap1 values, the totals of
                    ' 17, 18, EX17 and EX18, and the Exento of 10, 17 and 18 are added onto
                    ' whatever they held on entry.
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0
                    WAcumEx = 0
                    'Sumar las horas extras y guardarlas en el concepto
                    mTIEMPoEXTRA = New CLS_TIEMPoEXTRA_COLLECTION
                    ' Records are merged into one CLS_TIEMPoEXTRA per week keyed by the week
                    ' number as a string; merging only works when records of the same week arrive
                    ' consecutively, because only the previous record's week (mWeek) is compared.
                    For Each mTEXTRA In mCONCEPTOSHrs
                        ' A change of week starts a fresh accumulator; an unchanged week reuses
                        ' the one already stored under that key.
                        If mTEXTRA.Semana <> mWeek Then
                            mTEX_WEEK = New CLS_TIEMPoEXTRA
                            mTEX_WEEK.ClaveConcepto = mTEXTRA.Semana.ToString
                        Else
                            ' Same week as the previous record: fetch the accumulator added
                            ' earlier so this record's hours are summed into it.
                            mTEX_WEEK = mTIEMPoEXTRA.Item(mTEXTRA.Semana.ToString)
                        End If
                        With mTEX_WEEK
                            .DescansoActuales += mTEXTRA.DescansoActuales
                            .DescansoAnteriores += mTEXTRA.DescansoAnteriores
                            .DescansoTotal += mTEXTRA.DescansoTotal
                            .FestivoActual += mTEXTRA.FestivoActual
                            .FestivoAnteriores += mTEXTRA.FestivoAnteriores
                            .FestivoTotal += mTEXTRA.FestivoTotal
                            .HorasExtraActuales += mTEXTRA.HorasExtraActuales
                            .HorasExtraAnteriores += mTEXTRA.HorasExtraAnteriores
                            .HorasExtraTotales += mTEXTRA.HorasExtraTotales
                            .ClavePeriodo = mTEXTRA.ClavePeriodo
                            .Semana = mTEXTRA.Semana
                            ' A week counts as truncated if any of its records is truncated.
                            .IsSemanaTrunca = .IsSemanaTrunca Or mTEXTRA.IsSemanaTrunca
                        End With
                        ' The new accumulator is added only once, after its first record has been
                        ' summed in; later records of that week update the stored object in place.
                        If mTEXTRA.Semana <> mWeek Then mTIEMPoEXTRA.Add(mTEX_WEEK)
                        mWeek = mTEXTRA.Semana
                    Next

                    ' Second pass: each weekly aggregate is classified and priced, with WAcumEx
                    ' carrying the exempt amount already used into every following call.
                    For Each mTEXTRA In mTIEMPoEXTRA

                        mFACTORx = 1
                        ' The weekly limit for double-time hours is 9 (factor 1 times 9); the same
                        ' factor 1 is passed to the helpers as the number of exempt units.
                        mCX = mFACTORx * 9

                        With mTEXTRA
                            ' Example: 12 actual overtime hours give 9 doubles and 12-9 = 3
                            ' triples; 7 hours give 7 doubles and 0 triples. IIf evaluates both
                            ' branches, which is harmless here because both are plain arithmetic.
                            .HorasExtraDobles += IIf(mTEXTRA.HorasExtraActuales >= mCX, mCX, mTEXTRA.HorasExtraActuales)
                            .HorasExtraTriples += IIf(mTEXTRA.HorasExtraActuales >= mCX, mTEXTRA.HorasExtraActuales - mCX, 0)
                        End With
                        ' Truncated weeks still get their doubles/triples split, but none of their
                        ' amounts, holidays or rest days are priced or posted.
                        If mTEXTRA.IsSemanaTrunca = False Then 'Si la semana no es tu

                            ' Result indexes: 0 amount, 1 exempt, 2 taxable, 3 exempt accumulated
                            ' so far including WAcumEx; the 0 fills the MontoAnterior parameter.
                            mHEX = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mTEXTRA.HorasExtraDobles _
                                                            , 0, mFACTORx, WAcumEx) 'días
                            With mCONCEPTOS
                                .Item("10").Cap1 += mTEXTRA.HorasExtraDobles
                                .Item("10").Total += mHEX(0)
                                .Item("EX10").Total += mHEX(1)
                                .Item("PGR1").Total += mHEX(2)
                                .Item("10").Exento += mHEX(1)
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            End With
                            ' Index 3 already includes the previous WAcumEx, so Max keeps the
                            ' running exempt total growing across weeks and across the holiday and
                            ' rest-day calls below.
                            WAcumEx = Math.Max(WAcumEx, mHEX(3))
                            ' Triple hours are priced without any exemption and do not touch
                            ' WAcumEx.
                            mTRIPLES = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mTEXTRA.HorasExtraTriples)
                            With mCONCEPTOS
                                .Item("11").Cap1 += mTEXTRA.HorasExtraTriples
                                .Item("11").Total += mTRIPLES(0)
                                .Item("PGR1").Total += mTRIPLES(2)
                                ' Triple-time is fully taxable, so Exento is forced to 0 and
                                ' Gravado equals the accumulated Total.
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                            End With
                            '*********************************************************
                            '.FESTIVO Trabajado
                            '*********************************************************
                            mFEST = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mTEXTRA.FestivoActual _
                                                            , 0, mFACTORx, WAcumEx) 'días
                            With mCONCEPTOS
                                .Item("17").Cap1 += mTEXTRA.FestivoActual
                                .Item("17").Total += mFEST(0)
                                .Item("EX17").Total += mFEST(1)
                                .Item("PGR1").Total += mFEST(2)
                                .Item("17").Exento += mFEST(1)
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            End With
                            ' Holidays consume the same exempt allowance as double hours, so a
                            ' large holiday amount reduces what is left for the rest-day call and
                            ' for later weeks.
                            WAcumEx = Math.Max(WAcumEx, mFEST(3))


                            '*********************************************************
                            '.DESCANSO Trabajado
                            '*********************************************************
                            mDESC = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mTEXTRA.DescansoActuales _
                                                            , 0, mFACTORx, WAcumEx) 'días
                            With mCONCEPTOS
                                .Item("18").Cap1 += mTEXTRA.DescansoActuales
                                .Item("18").Total += mDESC(0)
                                .Item("EX18").Total += mDESC(1)
                                .Item("PGR1").Total += mDESC(2)
                                .Item("18").Exento += mDESC(1)
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            End With
                            ' After the rest-day call WAcumEx holds the exempt total used by every
                            ' priced concept so far.
                            WAcumEx = Math.Max(WAcumEx, mDESC(3))


                        End If

                    Next

                    ' EXEN is increased by the totals of EX10, EX17 and EX18 after all weeks; EX17
                    ' and EX18 are not cleared here, so any value they held on entry is included
                    ' too.
                    .Item("EXEN").Total += .Item("EX10").Total
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total

                End With

            Catch ex As Exception
                MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
            End Try
        End If
    End Function
    ''' <summary>
    ''' Prices triple-time hours at three times the hourly wage (daily wage / 8), e.g. SueldoDiario
    ''' 400 and 3 hours give 400/8*3*3 = 450. Index 2 (taxable) equals the amount, index 1 (exempt)
    ''' stays 0, and the array is all zeros when Horas is not positive.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim mHEX(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    mHEX(0) = (.SueldoDiario / 8 * 3 * Horas)
                    mHEX(2) = mHEX(0)
                    mHEX(2) = mHEX(0)
                End If
            End With
            Return mHEX
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices double-time hours at twice the hourly wage (daily wage / 8) and splits the amount
    ''' into exempt and taxable parts against a cap of minimum wage * 5 * nExentos. The cap is
    ''' shared with earlier calls through AcumEx. Returns [amount, exempt, taxable, new accumulated
    ''' exempt]; all zeros when Horas &lt;= 0.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                          , ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()
        Dim mHEX(4) As Double
        Dim Salario As Double
        Dim TopeExento As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    If Horas > 0 Then
                        Salario = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' Example with an assumed minimum wage of 200 and nExentos 1: TopeExento =
                        ' 200*5*1 = 1000.
                        TopeExento = Salario * 5 * nExentos

                        mHEX(0) = (mTRABAJADOR.SueldoDiario / 8 * 2 * Horas)

                        ' Three cases: at or below minimum wage the whole amount is exempt;
                        ' otherwise half is exempt when that half fits under the cap; otherwise
                        ' exactly the cap is exempt and the rest is taxable.
                        If mTRABAJADOR.SueldoDiario <= Salario Then
                            'Si su salario diario es menor que el salario mín.
                            mHEX(1) = mHEX(0)
                            mHEX(3) = mHEX(0)
                        ElseIf mHEX(0) / 2 <= TopeExento Then
                            'Si las horas dobles son menores o iguales que el tope exneto
                            mHEX(1) = mHEX(0) / 2
                            mHEX(2) = mHEX(0) / 2
                            mHEX(3) = mHEX(0) / 2
                        Else
                            ' Example: SueldoDiario 400, 9 hours gives 400/8*2*9 = 900, half 450
                            ' <= 1000, so 450 exempt and 450 taxable, unless the accumulated check
                            ' below lowers it.
                            mHEX(1) = TopeExento
                            mHEX(2) = mHEX(0) - TopeExento
                            mHEX(3) = TopeExento
                        End If
                        ' Applies the shared cap: if earlier calls already used part of it, only
                        ' the remainder (never below 0) stays exempt. Example: AcumEx 900 plus 450
                        ' exceeds 1000, so exempt = 100, taxable = 900-100 = 800, and index 3
                        ' becomes 1000.
                        If AcumEx + mHEX(3) > TopeExento Then
                            'Significa que ya hay horas que se acumularon
                            mHEX(1) = TopeExento - AcumEx
                            If mHEX(1) < 0 Then mHEX(1) = 0
                            mHEX(2) = mHEX(0) - mHEX(1)
                            mHEX(3) = TopeExento
                        Else
                            ' Below the cap, index 3 returns the new running exempt total, e.g.
                            ' AcumEx 450 + 450 = 900; the caller stores it through Math.Max.
                            mHEX(3) = AcumEx + mHEX(3)
                        End If
                    End If
                End With
            End With
            Return mHEX
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices worked rest days at twice the full daily wage per day, with the same exempt/taxable
    ''' split and shared-cap logic as the double-hours helper. Here nExentos is used exactly as
    ''' passed (1 from the caller), so the cap is minimum wage * 5 regardless of how many days are
    ''' given.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                           , ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()


        Dim mDESC(4) As Double
        Dim Salario As Double
        Dim TopeExento As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    If Dias > 0 Then
                        Salario = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        TopeExento = Salario * 5 * nExentos
                        ' Example: SueldoDiario 400 and 1.5 days give 400*2*1.5 = 1200; with an
                        ' assumed minimum wage of 200 the cap is 1000 and half is 600, so 600
                        ' exempt before the accumulated check.
                        mDESC(0) = (mTRABAJADOR.SueldoDiario * 2 * Dias)
                        If mTRABAJADOR.SueldoDiario <= Salario Then
                            'Si su salario diario es menor que el salario mín.
                            mDESC(1) = mDESC(0)
                            mDESC(3) = mDESC(0)
                        ElseIf mDESC(0) / 2 <= TopeExento Then
                            'Si las horas dobles son menores o iguales que el tope exneto
                            mDESC(1) = mDESC(0) / 2
                            mDESC(2) = mDESC(0) / 2
                            mDESC(3) = mDESC(0) / 2
                        Else
                            mDESC(1) = TopeExento
                            mDESC(2) = mDESC(0) - TopeExento
                            mDESC(3) = TopeExento
                        End If
                        If AcumEx + mDESC(3) > TopeExento Then
                            'Significa que ya hay horas que se acumularon
                            mDESC(1) = TopeExento - AcumEx
                            If mDESC(1) < 0 Then mDESC(1) = 0
                            mDESC(2) = mDESC(0) - mDESC(1)
                            mDESC(3) = TopeExento
                        Else
                            mDESC(3) = AcumEx + mDESC(3)
                        End If
                    End If
                End With
            End With
            Return mDESC
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices worked holidays at twice the daily wage per day, with the same exempt/taxable split
    ''' as the other helpers, but it ignores the nExentos argument and derives it from the number of
    ''' days instead.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                          , ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()

        Dim mDESC(4) As Double
        Dim Salario As Double
        Dim TopeExento As Double

        Try
            With mTRABAJADOR
                With mPERIODO
                    If Dias > 0 Then
                        Salario = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        '19.06.2008 Aumento para respetar lo que se capturó se capturó 2.5 factores
                        nExentos = IIf((Dias - Decimal.Truncate(Dias)) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                        TopeExento = Salario * 5 * nExentos
                        ' Example: SueldoDiario 400 and 2.5 days give 2000; with an assumed
                        ' minimum wage of 200 the cap is 200*5*3 = 3000, and half (1000) fits
                        ' under it.
                        mDESC(0) = mTRABAJADOR.SueldoDiario * 2 * Dias
                        If mTRABAJADOR.SueldoDiario <= Salario Then
                            'Si su salario diario es menor que el salario mín.
                            mDESC(1) = mDESC(0)
                            mDESC(3) = mDESC(0)
                        ElseIf mDESC(0) / 2 <= TopeExento Then
                            'Si las horas dobles son menores o iguales que el tope exneto
                            mDESC(1) = mDESC(0) / 2
                            mDESC(2) = mDESC(0) / 2
                            mDESC(3) = mDESC(0) / 2
                        Else
                            mDESC(1) = TopeExento
                            mDESC(2) = mDESC(0) - TopeExento
                            mDESC(3) = TopeExento
                        End If
                        ' The running total AcumEx is compared against this call's own day-based
                        ' cap, not the fixed cap used by the other helpers.
                        If AcumEx + mDESC(3) > TopeExento Then
                            'Significa que ya hay horas que se acumularon
                            mDESC(1) = TopeExento - AcumEx
                            If mDESC(1) < 0 Then mDESC(1) = 0
                            mDESC(2) = mDESC(0) - mDESC(1)
                            mDESC(3) = TopeExento
                        Else
                            mDESC(3) = AcumEx + mDESC(3)
                        End If
                    End If
                End With
            End With
            Return mDESC
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the captured amount of "10A" directly as its total when captured, otherwise keeps the
    ''' existing Total; the whole amount is taxable and added to PGR1.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS
                If .Item("10A").Capturado = True Then
                    .Item("10A").Total = (.Item("10A").Cap1)
                End If


                .Item("PGR1").Total += .Item("10A").Total

                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Prices "12" as Cap1 days of daily wage plus the fixed amount Cap2, fully taxable, e.g. Cap1
    ''' 2, SueldoDiario 300, Cap2 100 gives 700.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' With Cap1 zero the previous Total is kept, and Cap2 is then added onto it.
                    If .Item("12").Cap1 <> 0 Then
                        .Item("12").Total = .Item("12").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                    .Item("12").Total += .Item("12").Cap2
                    .Item("PGR1").Total += .Item("12").Total
                    .Item("12").Exento = 0
                    .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pricing as "12" for concept "13": Cap1 days at the daily wage plus Cap2, all taxable
    ''' and added to PGR1.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("13").Cap1 <> 0 Then
                        .Item("13").Total = .Item("13").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                    .Item("13").Total += .Item("13").Cap2
                    .Item("PGR1").Total += .Item("13").Total
                    .Item("13").Exento = 0
                    .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Splits "14" into a taxable part from Cap1 and an exempt part from Cap2; only the taxable
    ''' part goes to PGR1 and only the exempt part to EXEN.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim OtrasPer As Double
        Dim Gratificacion As Double
        Try
            With mCONCEPTOS
                If .Item("14").Cap1 <> 0 Then 'Gratificaciones retroactivas
                    Gratificacion = .Item("14").Cap1
                End If
                If .Item("14").Cap2 <> 0 Then 'Otras percepciones
                    OtrasPer = .Item("14").Cap2
                End If
                ' Example: Cap1 500 and Cap2 200 give Total 700, Gravado 500, Exento 200.
                .Item("14").Total = Gratificacion + OtrasPer
                .Item("PGR1").Total += Gratificacion
                .Item("EXEN").Total += OtrasPer
                .Item("14").Exento = OtrasPer
                .Item("14").Gravado = Gratificacion
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices "15" at twice the daily wage per unit in Cap1 plus Cap2, fully taxable.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A captured entry with Cap1 0 is reset to 0 before Cap2 is added, so a captured
                ' entry can hold only the fixed amount.
                If .Item("15").Capturado = True Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    ' Not captured: the same formula is applied regardless of Cap1, which yields 0
                    ' when Cap1 is 0.
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                .Item("15").Total += .Item("15").Cap2
                .Item("PGR1").Total += .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pricing as "12" for concept "16": Cap1 days at the daily wage plus Cap2, all taxable.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("16").Cap1 <> 0 Then
                        .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                    .Item("16").Total += .Item("16").Cap2
                    .Item("PGR1").Total += .Item("16").Total
                    .Item("16").Exento = 0
                    .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies Cap1 of "16A" straight into its total each time, fully taxable, so repeated calls do
    ''' not compound this concept's own total.
    ''' </summary>
    Public Function p_16A_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("16A").Total = .Item("16A").Cap1
                .Item("PGR1").Total += .Item("16A").Total
                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_EVENTOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies Cap1 of "16B" straight into its total, fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_16B_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("16B").Total = .Item("16B").Cap1
                .Item("PGR1").Total += .Item("16B").Total
                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_PMOMES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices "17" at twice the daily wage per unit in Cap1 plus Cap2, then exempts half of the
    ''' total up to a cap of 5 minimum wages when Cap1 is below 2, or 10 minimum wages otherwise.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim Salario As Double = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)


                    ' PGR1 receives the whole total, not just the taxable part computed below.
                    .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2 'Dobles y triples
                    .Item("PGR1").Total += .Item("17").Total
                    .Item("17").Exento = 0
                    ' Example with an assumed minimum wage of 200: Cap1 1 and SueldoDiario 400
                    ' give 800, half 400 <= 1000, so exempt 400; Cap1 3 and SueldoDiario 1000 give
                    ' 6000, half 3000 > 2000, so exempt 2000.
                    If .Item("17").Cap1 < 2 Then
                        If .Item("17").Total / 2 > Salario * 5 Then
                            .Item("17").Exento = Salario * 5
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    Else
                        If .Item("17").Total / 2 > Salario * 10 Then
                            .Item("17").Exento = Salario * 10
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    End If
                    ' EX17 is overwritten with this call's exempt amount rather than accumulated,
                    ' and it is not added to EXEN here.
                    .Item("EX17").Total = .Item("17").Exento
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same calculation as "17" for concept "18": twice the daily wage per unit plus Cap2, with
    ''' half exempt up to 5 or 10 minimum wages depending on whether Cap1 is below 2.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim Salario As Double = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)


                    .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("18").Cap2 'Dobles y triples
                    .Item("PGR1").Total += .Item("18").Total
                    .Item("18").Exento = 0
                    ' The cap switches at Cap1 = 2, so 1.9 units are still capped at 5 minimum
                    ' wages.
                    If .Item("18").Cap1 < 2 Then
                        If .Item("18").Total / 2 > Salario * 5 Then
                            .Item("18").Exento = Salario * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    Else
                        If .Item("18").Total / 2 > Salario * 10 Then
                            .Item("18").Exento = Salario * 10
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    End If
                    ' EX18 is overwritten with this call's exempt amount; p_10_HORAS_EXTRAS_ adds
                    ' EX18 to EXEN, so the order in which the two methods run changes the result.
                    .Item("EX18").Total = .Item("18").Exento
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

End Class
End Namespace
