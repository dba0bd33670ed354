' Computes payroll perception concepts for one worker and period, each method reading captured
' inputs (Capturado, Cap1 to Cap3) or day counts held in other concept items, then writing Total,
' Exento and Gravado back into the shared mCONCEPTOS collection. Most public methods also add an
' amount to the "PGR1" item, which works as a running accumulator across calls. Call order
' matters: p_01_Sueldo sets or reads "DVIG", and p_02_SeptimoDia then reads "DVIG" and adds its
' own days to it. Overtime, holiday and rest-day pay go through p_10_HORAS_EXTRAS_, which groups
' records by week and calls private helpers that each return a split amount. Each method catches
' its own exceptions and reports them in a message box.
Imports u = LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_WELNOMEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Base salary: pays either the captured days or the current "DVIG" day count at the worker's
    ''' daily salary. Results are written into item "01"; the function's work is done entirely
    ''' through these side effects on mCONCEPTOS.
    ''' </summary>
    Public Function p_01_Sueldo(mTRABAJADOR As CLS_TRABAJADORc,
                                mPERIODO As CLS_PERIODO,
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                mANUALES As CLS_COLLECTION_CONCEPTOS,
                                mSALDOS As CLS_SALDOS_COLLECTION,
                                mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            ' p_01_Sueldo

            With mTRABAJADOR
                ' Inside this inner With, the worker's salary has to be reached through
                ' mTRABAJADOR explicitly, because the leading dot now refers to mCONCEPTOS.
                With mCONCEPTOS
                    ' When captured, Cap1 is a day count, and Cap2 is used only if Cap1 is zero.
                    ' For example, Cap1 = 7 with SueldoDiario 300 gives a Total of 2100.
                    If .Item("01").Capturado Then
                        If .Item("01").Cap1 <> 0 Then
                            ' Overwrites "DVIG" with the captured days, so that p_02_SeptimoDia,
                            ' which reads "DVIG", bases the seventh day on these days instead of
                            ' the computed ones.
                            .Item("DVIG").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ElseIf Not .Item("01").Cap2 = Nothing Then
                            .Item("01").Total = (.Item("01").Cap2)
                        Else
                            .Item("01").Total = 0
                        End If

                    Else
                        ' Not captured: the day count comes from "DVIG" and is copied into Cap1,
                        ' so the item records the days it was paid on.
                        .Item("01").Cap1 = .Item("DVIG").Total
                        .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("DVIG").Total

                    End If
                    ' No exemption applies to salary, so Gravado always equals Total here.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                    ' Salary is added to the "PGR1" accumulator, so calling this more than once in
                    ' a run adds it again.
                    .Item("PGR1").Total += .Item("01").Total
                End With

            End With


        Catch ex As Exception

            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Seventh-day pay: either takes captured values or derives one sixth of the "DVIG" days, pays
    ''' those days at the daily salary and adds them back into "DVIG".
    ''' </summary>
    Public Function p_02_SeptimoDia(mTRABAJADOR As CLS_TRABAJADORc,
                                    mPERIODO As CLS_PERIODO,
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    mSALDOS As CLS_SALDOS_COLLECTION,
                                    mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            ' p_02_SeptimoDia

            'EL PAGO DEL 7MO DIA ES EQUIVALENTE A un sesto del sueldo vigente
            With mCONCEPTOS.Item("02")
                If .Capturado Then
                    ' The first nonzero capture wins: Cap1 is days priced at the daily salary,
                    ' while Cap2 or Cap3 are amounts copied as they stand.
                    If Not .Cap1 = Nothing Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' Captured seventh-day days are added to "DVIG", so later readers of
                        ' "DVIG" see salary days plus seventh-day days.
                        mCONCEPTOS.Item("DVIG").Total += .Cap1
                    ElseIf Not .Cap2 = Nothing Then
                        .Total = .Cap2

                    ElseIf Not .Cap3 = Nothing Then
                        .Total = .Cap3

                    Else
                        .Total = 0

                    End If
                Else
                    Dim DiasVigentes = mCONCEPTOS.Item("DVIG").Total
                    ' Example: DVIG = 6 gives Cap1 ≈ 1.0 day, a Total of one daily salary, and
                    ' DVIG then becomes 7. This depends on p_01_Sueldo having already set "DVIG".
                    .Cap1 = (DiasVigentes * 0.16666666666666674)
                    .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)
                    mCONCEPTOS.Item("DVIG").Total += .Cap1

                End If

                ' Fully taxable: Exento is zeroed, so Gravado equals Total.
                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Paternity leave pay: a captured Cap1 is taken directly as the amount; otherwise it is the
    ''' "DPXP" day count times the daily salary. This concept is fully taxable and is not added to
    ''' "PGR1".
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(mTRABAJADOR As CLS_TRABAJADORc,
                                    mPERIODO As CLS_PERIODO,
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    mSALDOS As CLS_SALDOS_COLLECTION,
                                    mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            ' p_02P_PermisoPaternidad
            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    ' A zero Cap1 on a captured item yields a zero Total, even if other captures
                    ' are set.
                    If Not .Cap1 = Nothing Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    ' Keeps the day count in Cap1 and prices it, e.g. 5 DPXP days at 300 give
                    ' 1500.
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception

            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Commissions: Total is the first nonzero of Cap1, Cap2 or Cap3, and Capturado is not checked.
    ''' </summary>
    Public Function p_03_Comisiones(mTRABAJADOR As CLS_TRABAJADORc,
                                    mPERIODO As CLS_PERIODO,
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    mSALDOS As CLS_SALDOS_COLLECTION,
                                    mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            ' p_03_Comisiones
            With mCONCEPTOS
                ' If all three captures are zero, Total keeps whatever value it already held, and
                ' that value is still added to "PGR1" below.
                If .Item("03").Cap1 <> Nothing Then
                    .Item("03").Total = .Item("03").Cap1

                ElseIf Not .Item("03").Cap2 = Nothing Then
                    .Item("03").Total = .Item("03").Cap2

                ElseIf Not .Item("03").Cap3 = Nothing Then
                    .Item("03").Total = .Item("03").Cap3

                End If

                ' ACUMULA PARA EL PRIMER RENGLON DE LA GRAFICACION
                .Item("PGR1").Total += .Item("03").Total

                ' Commissions are treated as fully taxable.
                .Item("03").Exento = 0

                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception

            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Extra quarters: when captured, Total is Cap1 units priced at the global parameter
    ''' CuartosExtras plus the amount in Cap2. For example, 3 units at 50 plus 20 give 170.
    ''' </summary>
    Public Function p_04_CuartosExtras(mTRABAJADOR As CLS_TRABAJADORc,
                                       mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       mSALDOS As CLS_SALDOS_COLLECTION,
                                       mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            ' p_04_CuartosExtras_

            With mCONCEPTOS

                ' When not captured, the existing Total is kept and still added to "PGR1".
                If .Item("04").Capturado Then
                    .Item("04").Total = .Item("04").Cap1 * u.gPARAMS02.CuartosExtras + .Item("04").Cap2
                End If

                .Item("PGR1").Total += .Item("04").Total

                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With

        Catch ex As Exception

            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pending days: pays days owed from the previous period, either captured in "DPEND".Cap1 or
    ''' derived from the worker's last hire or movement date. Both branches copy the day count into
    ''' "05".Cap1 and price it at the daily salary.
    ''' </summary>
    Public Function p_05_DiasPendientes(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        mSALDOS As CLS_SALDOS_COLLECTION,
                                        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            ' p_05_DiasPendientes

            With mCONCEPTOS
                ' "DPEND" is cleared first, so a run with no captured or derived days leaves it at
                ' zero. "05".Total, however, is not cleared here.
                .Item("DPEND").Total = 0
                If .Item("DPEND").Capturado Then
                    ' A captured zero is skipped, which leaves "05" unchanged.
                    If Not .Item("DPEND").Cap1 = Nothing Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If

                Else
                    ' Only applies when nothing was paid in the previous period and the last
                    ' movement is "A" or "R", dated inside that previous period's range.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' Days between the movement date and this period's start. For example,
                            ' a movement on the 10th with a period start on the 15th gives 5 days;
                            ' at a salary of 300 this pays 1500.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                End If
                ' ACUMULA PARA EL PRIMER RENGLON DE LA GRAFICACION
                .Item("PGR1").Total += .Item("05").Total

                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With

        Catch ex As Exception

            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Piecework: Total is the first nonzero of Cap1, Cap2 or Cap3, following the same rule as
    ''' p_03_Comisiones. If all three are zero, the prior Total stays and is still accumulated into
    ''' "PGR1".
    ''' </summary>
    Public Function p_06_Destajos(mTRABAJADOR As CLS_TRABAJADORc,
                                    mPERIODO As CLS_PERIODO,
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    mSALDOS As CLS_SALDOS_COLLECTION,
                                    mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            ' p_06_Destajos
            With mCONCEPTOS
                If .Item("06").Cap1 <> Nothing Then
                    .Item("06").Total = .Item("06").Cap1

                ElseIf Not .Item("06").Cap2 = Nothing Then
                    .Item("06").Total = .Item("06").Cap2

                ElseIf Not .Item("06").Cap3 = Nothing Then
                    .Item("06").Total = .Item("06").Cap3

                End If

                ' ACUMULA PARA EL PRIMER RENGLON DE LA GRAFICACION
                .Item("PGR1").Total += .Item("06").Total

                .Item("06").Exento = 0

                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
            End With
        Catch ex As Exception

            MessageBox.Show("p_06_DESTAJOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Position levelling: when captured, Cap1 is taken as the amount. Either way the current Total
    ''' is added to "PGR1" and treated as fully taxable.
    ''' </summary>
    Public Function p_07_NivelacionPuesto(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          mSALDOS As CLS_SALDOS_COLLECTION,
                                          mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            ' p_07_NivelacionPuesto
            With mCONCEPTOS

                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1
                End If

                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento

            End With
        Catch ex As Exception

            MessageBox.Show("p_07_NivelacionPuesto_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pantry concept: when captured, Cap1 becomes Total. The Total is then accumulated into "PGR1"
    ''' with no exemption.
    ''' </summary>
    Public Function p_08_DescDespensa(mTRABAJADOR As CLS_TRABAJADORc,
                                      mPERIODO As CLS_PERIODO,
                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      mSALDOS As CLS_SALDOS_COLLECTION,
                                      mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            ' p_08_DescDespensa
            With mCONCEPTOS

                If .Item("08").Capturado Then
                    .Item("08").Total = .Item("08").Cap1
                End If

                .Item("PGR1").Total += .Item("08").Total

                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With
        Catch ex As Exception

            MessageBox.Show("p_08_DescDespensa_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overtime, holiday and rest-day pay: sums the time records per week, then prices each week
    ''' through the helper functions. Amounts go into items "10", "11", "17" and "18", exempt parts
    ''' into "EX10", "EX17" and "EX18", and those in turn into "EXEN".
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object

        ' With no time records, nothing is computed and no totals are reset.
        If mCONCEPTOSHrs IsNot Nothing Then


            Try
                ' p_10_HORAS_EXTRAS_

                Dim regHrs As CLS_TIEMPoEXTRA, reghrsF As CLS_TIEMPoEXTRA
                Dim colHrs As CLS_TIEMPoEXTRA_COLLECTION

                With mCONCEPTOS
                    ' Only these three totals are cleared before the weekly loop. Items "17" and
                    ' "18" and all Cap1 values keep accumulating with +=.
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0

                    'acumular HORAS EXTRAS por semana 
                    colHrs = New CLS_TIEMPoEXTRA_COLLECTION
                    Dim nSemana As Integer

                    ' Groups records by week. A new group starts whenever Semana differs from the
                    ' previous record's, so records of the same week must be consecutive. nSemana
                    ' starts at 0.
                    For Each regHrs In mCONCEPTOSHrs
                        If regHrs.Semana <> nSemana Then
                            ' The group's ClaveConcepto is the week number as text, which is the
                            ' key used by the lookup in the Else branch.
                            reghrsF = New CLS_TIEMPoEXTRA With {.ClaveConcepto = regHrs.Semana.ToString}
                        Else
                            reghrsF = colHrs.Item(regHrs.Semana.ToString)
                        End If
                        With reghrsF
                            .DescansoActuales += regHrs.DescansoActuales
                            .DescansoAnteriores += regHrs.DescansoAnteriores
                            .DescansoTotal += regHrs.DescansoTotal
                            .FestivoActual += regHrs.FestivoActual
                            .FestivoAnteriores += regHrs.FestivoAnteriores
                            .FestivoTotal += regHrs.FestivoTotal
                            .HorasExtraActuales += regHrs.HorasExtraActuales
                            .HorasExtraAnteriores += regHrs.HorasExtraAnteriores
                            .HorasExtraTotales += regHrs.HorasExtraTotales

                            .ClavePeriodo = regHrs.ClavePeriodo
                            .Semana = regHrs.Semana

                        End With
                        ' The group is added only when it is created; later records of the same
                        ' week update the object already in colHrs.
                        If regHrs.Semana <> nSemana Then colHrs.Add(reghrsF)
                        nSemana = regHrs.Semana
                    Next

                    For Each regHrs In colHrs
                        ' Each week allows one exemption unit. Up to 9 actual hours are double and
                        ' the rest are triple: for example, 12 hours give 9 double and 3 triple,
                        ' while 7 hours give 7 double and 0 triple.
                        Dim NumeroDeExentos As Double = 1

                        'DETERMINA EL TOPE DE HORAS
                        regHrs.HorasExtraDobles += IIf(regHrs.HorasExtraActuales >= 9, 9, regHrs.HorasExtraActuales)
                        regHrs.HorasExtraTriples += IIf(regHrs.HorasExtraActuales >= 9, regHrs.HorasExtraActuales - 9, 0)

                        ' Weeks flagged IsSemanaTrunca are skipped entirely, so none of their
                        ' hours, holidays or rest days are paid here.
                        If Not regHrs.IsSemanaTrunca Then

                            Dim HrsExDbl As Double()

                            ' The returned slots are the full pay (0), its exempt part (1) and the
                            ' non-exempt part (2). Only slot 2 is added to "PGR1".
                            HrsExDbl = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, regHrs.HorasExtraDobles, 0, NumeroDeExentos)
                            .Item("10").Cap1 += regHrs.HorasExtraDobles
                            .Item("10").Total += HrsExDbl(0)
                            .Item("EX10").Total += HrsExDbl(1)
                            .Item("PGR1").Total += HrsExDbl(2)

                            .Item("10").Exento += HrsExDbl(1)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento


                            Dim HrsExTpl As Double()

                            ' Triple hours get no exemption: slot 0 is the pay and slot 2 repeats
                            ' it for "PGR1".
                            HrsExTpl = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, regHrs.HorasExtraTriples)
                            .Item("11").Cap1 += regHrs.HorasExtraTriples
                            .Item("11").Total += HrsExTpl(0)
                            .Item("PGR1").Total += HrsExTpl(2)

                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento


                            Dim Festivo As Double()

                            ' Holiday days are priced by SUB_FESTIVO_, which replaces the
                            ' exemption count passed here with the rounded-up day count.
                            Festivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, regHrs.FestivoActual, 0, NumeroDeExentos)
                            .Item("17").Cap1 += regHrs.FestivoActual
                            .Item("17").Total += Festivo(0)
                            .Item("EX17").Total += Festivo(1)
                            .Item("PGR1").Total += Festivo(2)

                            .Item("17").Exento += Festivo(1)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento


                            Dim Descanso As Double()

                            ' Rest days worked are priced at double the daily salary, with the
                            ' same exemption split as double hours.
                            Descanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, regHrs.DescansoActuales, 0, NumeroDeExentos)
                            .Item("18").Cap1 += regHrs.DescansoActuales
                            .Item("18").Total += Descanso(0)
                            .Item("EX18").Total += Descanso(1)
                            .Item("PGR1").Total += Descanso(2)

                            .Item("18").Exento += Descanso(1)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                    Next


                    ' The exempt totals from all weeks are added into "EXEN".
                    .Item("EXEN").Total += .Item("EX10").Total
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total

                End With


            Catch ex As Exception

                MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
            End Try

        End If
    End Function

    ''' <summary>
    ''' Triple-time pay: one hour is the daily salary divided by 8, and it is paid three times over.
    ''' For example, a salary of 400 with 3 hours gives 450. The result is fully taxable.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR As CLS_TRABAJADORc, Horas As Double) As Double()
        Try
            With mTRABAJADOR
                ' A four-slot array, all zero by default, so zero or negative hours return all
                ' zeros.
                Dim Valores(3) As Double
                If Horas > 0 Then
                    Valores(0) = (.SueldoDiario / 8) * 3 * Horas

                    Valores(2) = Valores(0)

                    Valores(2) = Valores(0)
                End If
                Return Valores

            End With

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Double-time pay with exemption: hours are priced at twice the hourly rate (salary / 8). The
    ''' pay is then split into an exempt slot 1 and a taxable slot 2, using a cap of SalMin × 5 ×
    ''' nExentos.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Horas As Double, MontoAnterior As Double, nExentos As Integer) As Double()
        Try
            ' SUB_HORAS_EXTRAS_DOBLES
            With mTRABAJADOR
                Dim Valores(3) As Double
                If Horas > 0 Then
                    ' SalMin comes from GetSalarioMinimo_ for this worker and period, and serves
                    ' both as the threshold and as the base of the cap.
                    Dim SalMin As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    Dim total As Double = SalMin * 5 * nExentos
                    Valores(0) = ((.SueldoDiario / 8) * 2 * Horas)
                    ' At or below SalMin, everything is exempt and slot 2 stays 0. Otherwise half
                    ' the pay is exempt up to the cap. Example: salary 400 and 9 hours give 900;
                    ' with SalMin 200 the cap is 1000, so 450 is exempt and 450 taxable. With a
                    ' cap of 300, 300 is exempt and 600 taxable.
                    If .SueldoDiario <= SalMin Then
                        Valores(1) = Valores(0)
                    ElseIf (Valores(0) / 2) <= total Then
                        Valores(1) = Valores(0) / 2
                        Valores(2) = Valores(0) / 2
                    Else
                        Valores(1) = total
                        Valores(2) = Valores(0) - total
                    End If

                End If
                Return Valores

            End With

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rest-day pay: days are paid at double the daily salary, then split into exempt and taxable
    ''' parts by the same rule as double hours.
    ''' </summary>
    Private Function SUB_DESCANSO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Dias As Double, MontoAnterior As Double, nExentos As Double) As Double()
        Try
            With mTRABAJADOR
                Dim Valores(3) As Double
                If Dias > 0 Then
                    Dim SalMin As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    Dim total As Double = SalMin * 5 * nExentos

                    ' Example: salary 400 for 1 day gives 800. With SalMin 200 and nExentos 1 the
                    ' cap is 1000, so 400 is exempt and 400 taxable.
                    Valores(0) = ((.SueldoDiario * 2 * Dias))
                    If .SueldoDiario <= SalMin Then
                        Valores(1) = Valores(0)
                    ElseIf (Valores(0) / 2) <= total Then
                        Valores(1) = Valores(0) / 2
                        Valores(2) = Valores(0) / 2
                    Else
                        Valores(1) = total
                        Valores(2) = Valores(0) - total
                    End If
                End If
                Return Valores

            End With

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Holiday pay: days are paid at double the daily salary, and the exemption cap scales with the
    ''' number of days, rounded up.
    ''' </summary>
    Private Function SUB_FESTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Dias As Double, MontoAnterior As Double, nExentos As Double) As Double()
        Try
            With mTRABAJADOR
                Dim Valores(3) As Double
                If Dias > 0 Then
                    Dim SalMin As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                    ' nExentos becomes the day count rounded up: 1.5 days gives 2 and 2 days gives
                    ' 2. This overrides the caller's argument.
                    nExentos = IIf(Dias - Decimal.Truncate(CDec(Dias)) > 0, Decimal.Truncate(CDec(Dias)) + 1, Decimal.Truncate(CDec(Dias)))
                    Dim total As Double = SalMin * 5 * nExentos

                    Valores(0) = (.SueldoDiario * 2 * Dias)
                    If .SueldoDiario <= SalMin Then
                        Valores(1) = Valores(0)
                    ElseIf (Valores(0) / 2) <= total Then
                        Valores(1) = Valores(0) / 2
                        Valores(2) = Valores(0) / 2
                    Else
                        Valores(1) = total
                        Valores(2) = Valores(0) - total
                    End If
                End If
                Return Valores

            End With

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Salary advance: a nonzero Cap1 is priced as days at the daily salary, then Cap2 is added as
    ''' a plain amount. The result is fully taxable and accumulated into "PGR1".
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            ' p_12_ANTICIPO_SUELDO_
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("12").Cap1 <> Nothing Then
                        .Item("12").Total = .Item("12").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                    ' Cap2 is added to whatever Total holds, so when Cap1 is zero the existing
                    ' Total is the base.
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
    ''' Bonuses: Total is always recomputed as Cap1 days at the daily salary plus the amount in
    ''' Cap2, whatever the state of Capturado.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            ' p_13_GRATIFICACIONES_

            With mTRABAJADOR
                With mCONCEPTOS
                    ' Example: Cap1 = 2 days at a salary of 300 plus Cap2 = 100 gives 700, all
                    ' taxable.
                    .Item("13").Total = .Item("13").Cap1 * mTRABAJADOR.SueldoDiario + .Item("13").Cap2

                    ' ACUMULA PARA EL PRIMER RENGLON DE LA GRAFICACION
                    .Item("PGR1").Total += .Item("13").Total

                    .Item("13").Exento = 0
                    .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                End With

            End With

        Catch ex As Exception

            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function
End Class
