' Computes payroll perceptions for one worker in one period and writes every result into the
' concept collection passed in, adding taxable amounts into the running "PGR1" total. Most
' concepts take the first nonzero captured value, or multiply captured days by the daily wage. The
' salary concept splits the period when the wage changed inside it. The overtime routine sums the
' time-extra records, then calls the double, triple, holiday and rest-day helpers, passing each
' one exempt amounts from the earlier calls, and adds the exempt totals into "EXEN". On an
' exception the message is shown and the function returns Nothing.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FUNCIONES
Partial Public Class CLS_LORVEZA
    Implements I_FORMULARIO


    '*SUBRUTINAS PARA EL CALCULO DE LAS PERCEPCIONES SUJETAS A CONSIDERACION DEL TABULADOR
#Region "TABULADOR"

    ''' <summary>
    ''' Fills Total, Exento and Gravado of concept "01" and adds the Total to "PGR1". It returns no
    ''' value, so it is used only for its effect on mCONCEPTOS. When nothing was captured, concept
    ''' "DVIG" must already hold the period's day count.
    ''' </summary>
    Public Function p_01_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            '*DATOS INCIALES

            With mCONCEPTOS
                ' The registration date and the entry date must both fall on or before the
                ' period's last day. Otherwise the worker earns nothing here and "PGR1" is left
                ' untouched.
                If (CDate(mTRABAJADOR.FechaAlta) <= mPERIODO.FechaFinal) And (CDate(mTRABAJADOR.FechaIngreso) <= mPERIODO.FechaFinal) Then

                    If .Item("01").Capturado Then
                        ' A captured Cap1 is a day count. It overwrites "DVIG" and is paid at the
                        ' current daily wage, e.g. 10 days at 300 gives 3000.
                        If .Item("01").Cap1 <> 0 Then
                            .Item("DVIG").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        Else
                            ' With no day count, a captured Cap2 is taken as the amount itself;
                            ' with neither, the concept is zero.
                            If .Item("01").Cap2 <> 0 Then
                                .Item("01").Total = .Item("01").Cap2
                            Else
                                .Item("01").Total = 0
                            End If
                        End If

                    Else
                        ' Cap1 records the day count used, so the days appear even when nothing
                        ' was captured.
                        .Item("01").Cap1 = .Item("DVIG").Total
                        ' When a movement falls in the period, DiasMovimiento days are paid at
                        ' SueldoDiario and the remaining DVIG days at SalarioAnterior. Example:
                        ' DVIG 15, DiasMovimiento 5, SueldoDiario 300, SalarioAnterior 250 gives 5
                        ' × 300 + 10 × 250 = 4000, with Cap1 5, Cap2 300 and Cap3 10.
                        If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, mPERIODO.FechaInicial, mPERIODO.FechaFinal) Then
                            Dim nMonto1 As Double = mTRABAJADOR.SueldoDiario * mTRABAJADOR.DiasMovimiento
                            Dim nMonto2 As Double = mTRABAJADOR.SalarioAnterior * (.Item("DVIG").Total - mTRABAJADOR.DiasMovimiento)

                            .Item("01").Cap1 = mTRABAJADOR.DiasMovimiento
                            .Item("01").Cap2 = mTRABAJADOR.SueldoDiario
                            .Item("01").Cap3 = .Item("DVIG").Total - mTRABAJADOR.DiasMovimiento
                            .Item("01").Total = nMonto1 + nMonto2
                        Else

                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("DVIG").Total
                        End If
                    End If


                    ' The whole salary is taxable: Exento is fixed at zero, so Gravado equals
                    ' Total.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                    .Item("PGR1").Total += .Item("01").Total
                Else
                    ' Only Total is cleared here; Exento and Gravado keep whatever they held.
                    .Item("01").Total = 0
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 on concept "03" as its Total, treats all of
    ''' it as taxable and adds it to "PGR1". If all three are zero, the Total keeps its previous
    ''' value and that value is still added.
    ''' </summary>
    Public Function p_03_BONIFICACION_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' Cap1 has priority over Cap2, and Cap2 over Cap3; e.g. Cap1 0, Cap2 500, Cap3 800
                ' gives 500.
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1

                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2

                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If

                '* PERCEPCION GRAVADA
                .Item("PGR1").Total += .Item("03").Total

                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_BONIFICACION_ANUAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same rule as p_03_BONIFICACION_ANUAL_ to the same concept key "03", so each of
    ''' the two routines that runs adds the "03" Total to "PGR1".
    ''' </summary>
    Public Function p_03_COMISIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1

                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2

                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If

                '* PERCEPCION GRAVADA
                .Item("PGR1").Total += .Item("03").Total

                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "04": the first nonzero captured value becomes the Total, with no exempt part, and
    ''' is added whole to "PGR1".
    ''' </summary>
    Public Function p_04_HONORARIOS_ASIMILABLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("04").Cap1 <> 0 Then
                    .Item("04").Total = .Item("04").Cap1

                ElseIf .Item("04").Cap2 <> 0 Then
                    .Item("04").Total = .Item("04").Cap2

                ElseIf .Item("04").Cap3 <> 0 Then
                    .Item("04").Total = .Item("04").Cap3
                End If

                '* PERCEPCION GRAVADA
                .Item("PGR1").Total += .Item("04").Total

                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_HONORARIOS_ASIMILABLES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pays pending days at the current daily wage into concept "05". The day count comes either
    ''' from a capture in "DPEND" or from a last movement dated in the previous period.
    ''' </summary>
    Public Function p_05_DIAS_PENDIENTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                ' A capture takes precedence. A captured "DPEND" whose Cap1 is zero leaves "05"
                ' unchanged, and the automatic rule is not tried.
                If .Item("DPEND").Capturado Then

                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If

                ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And
                     (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") AndAlso
                        ((mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt) And (mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt)) Then

                    ' The automatic rule applies when nothing was paid in the previous period and
                    ' the last movement is "A" or "R" and dated inside that previous period; all
                    ' of these must hold. Days run from the movement date to the current period's
                    ' first day. A movement on the 10th and a period starting on the 16th gives 6
                    ' days, paid as 6 × the daily wage.
                    .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                    .Item("05").Cap1 = .Item("DPEND").Total
                    .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                End If

                '* PERCEPCION GRAVADA
                .Item("PGR1").Total += .Item("05").Total

                ' Pending-day pay has no exempt part. When neither branch ran, the amounts come
                ' from whatever "05" already held.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept "05A": the first nonzero of Cap1, Cap2 and Cap3 is a day count multiplied by the
    ''' daily wage, e.g. Cap2 = 3 at 300 gives 900. With all three zero, the Total is left as it
    ''' was.
    ''' </summary>
    Public Function p_05A_DIAS_PENDIENTES_B4_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If .Item("05A").Cap1 <> 0 Then
                    .Item("05A").Total = .Item("05A").Cap1 * mTRABAJADOR.SueldoDiario

                ElseIf .Item("05A").Cap2 <> 0 Then
                    .Item("05A").Total = .Item("05A").Cap2 * mTRABAJADOR.SueldoDiario

                ElseIf .Item("05A").Cap3 <> 0 Then
                    .Item("05A").Total = .Item("05A").Cap3 * mTRABAJADOR.SueldoDiario

                End If

                '* PERCEPCION GRAVADA
                .Item("PGR1").Total += .Item("05A").Total

                .Item("05A").Exento = 0
                .Item("05A").Gravado = .Item("05A").Total - .Item("05A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05A_DIAS_PENDIENTES_B4_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds overtime, holiday and rest-day pay from the worker's time-extra records and does
    ''' nothing when that collection is Nothing. The helpers must run in the order double, holiday,
    ''' rest day, because the holiday call receives the double-hour exempt amount and the rest-day
    ''' call receives the sum of both.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        If Not mCONCEPTOSHrs Is Nothing Then
            Try
                With mCONCEPTOS

                    ' The Totals of "10", "EX10", "11" and "BIMS" are cleared so the sums below
                    ' start from zero. The Cap1 fields and the "17" and "18" totals are added to,
                    ' not cleared.
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0


                    .Item("11").Total = 0
                    .Item("BIMS").Total = 0

                    ' OHoras accumulates the records: hours, holidays and rest days are summed by
                    ' kind, and its Total field is reused as a counter of week changes.
                    Dim OHoras As New CLS_TIEMPoEXTRA

                    For Each c As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                        OHoras.DescansoActuales += c.DescansoActuales
                        OHoras.DescansoAnteriores += c.DescansoAnteriores
                        OHoras.DescansoTotal += c.DescansoTotal

                        OHoras.FestivoActual += c.FestivoActual
                        OHoras.FestivoAnteriores += c.FestivoAnteriores
                        OHoras.FestivoTotal += c.FestivoTotal



                        OHoras.HorasExtraActuales += c.HorasExtraActuales
                        OHoras.HorasExtraAnteriores += c.HorasExtraAnteriores
                        OHoras.HorasExtraTotales += c.HorasExtraTotales

                        OHoras.ClavePeriodo = c.ClavePeriodo


                        ' Counts each time a record's Semana differs from the one stored before
                        ' it. Consecutive records for the same week add nothing.
                        OHoras.Total += IIf(OHoras.Semana <> c.Semana, 1, 0)

                        OHoras.Semana = c.Semana
                        c = Nothing
                    Next


                    Dim MontoAnterior As Double = 0
                    Dim ExentoAnterior As Double
                    Dim MontoGravado As Double
                    Dim MontoActual As Double
                    Dim HorasMaximas As Integer = 18
                    ' Exentos multiplies the exempt ceiling in the helpers: it is 2 when any week
                    ' change was counted, otherwise 1. OHoras.Total is reset right after because
                    ' it served only as this counter.
                    Dim Exentos As Double = IIf(OHoras.Total > 0, 2, 1)
                    Dim Montos() As Double, MontosT() As Double, MontoD() As Double

                    OHoras.Total = 0

                    ' IsSemanaTrunca decides which counts are paid: the current-period counts
                    ' here, the previous-period counts in the Else branch.
                    If Not OHoras.IsSemanaTrunca Then
                        '*SE CALCULAN LAS HORAS DOBLES
                        If OHoras.HorasExtraActuales > HorasMaximas Then

                            ' Only the first 18 hours are doubled and the excess is paid triple.
                            ' Example: 22 hours gives 18 double and 4 triple, unless Cap1 of "11"
                            ' holds a captured triple count, which is used instead.
                            MontoActual = HorasMaximas
                            ' In the returned array, slot 0 is the gross amount, slot 1 the exempt
                            ' part and slot 2 the taxable part. "PGR1" receives only the taxable
                            ' slot, while "EX10" and Exento receive the exempt one.
                            Montos = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, MontoActual, 0, Exentos)

                            .Item("10").Cap1 += MontoActual
                            .Item("10").Total += Montos(0)
                            .Item("EX10").Total += Montos(1)
                            .Item("PGR1").Total += Montos(2)
                            .Item("10").Exento += Montos(1)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                            '*CALCULO HORAS TRIPLES

                            MontoActual = OHoras.HorasExtraActuales - HorasMaximas
                            If .Item("11").Cap1 <> 0 Then
                                MontoActual = .Item("11").Cap1
                            End If
                            ' Triple hours are fully taxable: the helper leaves slot 1 at zero and
                            ' puts the gross amount in slot 2.
                            MontosT = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, MontoActual)

                            .Item("11").Cap1 += MontoActual
                            .Item("11").Total += MontosT(0)
                            .Item("PGR1").Total += MontosT(2)
                            '*SE DA A CONOCER EXPOSITIVAMENTE COMO DICE LA LEY
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                        Else

                            MontoActual = OHoras.HorasExtraActuales
                            Montos = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, MontoActual, 0, Exentos)

                            .Item("10").Cap1 += MontoActual
                            .Item("10").Total += Montos(0)
                            .Item("EX10").Total += Montos(1)
                            .Item("PGR1").Total += Montos(2)
                            .Item("10").Exento += Montos(1)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                            ' Within the limit, all hours are doubled, and triple pay is computed
                            ' only when a triple count was captured.
                            If .Item("11").Cap1 <> 0 Then

                                '*CALCULO HORAS TRIPLES
                                MontoActual = .Item("11").Cap1
                                MontosT = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, MontoActual)

                                .Item("11").Cap1 += MontoActual
                                .Item("11").Total += MontosT(0)
                                .Item("PGR1").Total += MontosT(2)
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                            End If

                        End If

                        ' A captured Cap2 on "17" replaces the computed holiday gross as the
                        ' Total. The exempt and taxable parts still come from SUB_FESTIVO_ applied
                        ' to the recorded holiday count.
                        If .Item("17").Cap2 <> 0 Then
                            MontoActual = OHoras.FestivoActual
                            ' Montos is always set by this point because both branches above call
                            ' SUB_HORAS_EXTRAS_DOBLES_P_.
                            MontoD = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, MontoActual, Montos(1), Exentos)

                            .Item("17").Total = .Item("17").Cap2
                            .Item("EX17").Total += MontoD(1)
                            .Item("PGR1").Total += MontoD(2)
                            .Item("17").Exento += MontoD(1)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            MontoActual = OHoras.FestivoActual
                            MontoD = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, MontoActual, Montos(1), Exentos)

                            .Item("17").Cap1 += MontoActual
                            .Item("17").Total += MontoD(0)
                            .Item("EX17").Total += MontoD(1)
                            .Item("PGR1").Total += MontoD(2)
                            .Item("17").Exento += MontoD(1)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If

                        MontoActual = OHoras.DescansoActuales
                        ' The rest-day helper receives the double-hour and holiday exempt parts
                        ' added together, so both must already be computed.
                        MontosT = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, MontoActual, Montos(1) + MontoD(1), Exentos)
                        .Item("18").Cap1 += MontoActual
                        .Item("18").Total += MontosT(0)
                        .Item("EX18").Total += MontosT(1)
                        .Item("PGR1").Total += MontosT(2)
                        .Item("18").Exento += MontosT(1)
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else

                        '*SEMANA TRUNCA
                        If OHoras.HorasExtraAnteriores > HorasMaximas Then
                            ' In a truncated week, the previous-period counts are used and each
                            ' helper is called twice. The second call receives the first call's
                            ' exempt or gross amount, and only the second result is posted to the
                            ' concepts.
                            MontoActual = HorasMaximas
                            Montos = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, MontoActual, 0, Exentos)
                            MontoAnterior = Montos(0)
                            ExentoAnterior = Montos(1)
                            MontoGravado = Montos(2)
                            Montos = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, MontoActual, ExentoAnterior, Exentos)

                            .Item("10").Cap1 += MontoActual
                            .Item("10").Total += Montos(0)
                            .Item("EX10").Total += Montos(1)
                            .Item("PGR1").Total += Montos(2)

                            MontoActual = OHoras.HorasExtraAnteriores - HorasMaximas
                            MontosT = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, MontoActual)

                            MontoGravado = MontosT(0)
                            MontoGravado = MontosT(1)
                            MontoGravado = MontosT(2)

                        Else


                            MontoActual = OHoras.HorasExtraAnteriores
                            Montos = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, MontoActual, 0, Exentos)
                            MontoAnterior = Montos(0)
                            ExentoAnterior = Montos(1)
                            MontoGravado = Montos(2)
                            Montos = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, MontoActual, ExentoAnterior, Exentos)

                            .Item("10").Cap1 += MontoActual
                            .Item("10").Total += Montos(0)
                            .Item("EX10").Total += Montos(1)
                            .Item("PGR1").Total += Montos(2)


                        End If


                        If .Item("17").Cap2 <> 0 Then
                            '*HORAS FESTIVO
                            .Item("17").Total = .Item("17").Cap2
                            ' No exempt part is taken here; the rest-day call below still reads
                            ' slot 1.
                            MontoD = New Double(3) {}
                        Else

                            MontoActual = OHoras.FestivoAnteriores
                            MontoD = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, MontoActual, Montos(1), Exentos)

                            MontoAnterior = MontoD(0)
                            ExentoAnterior = MontoD(1)
                            MontoGravado = MontoD(2)
                            MontoD = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, MontoActual, MontoAnterior, Exentos)

                            .Item("17").Cap1 += MontoActual
                            .Item("17").Total += MontoD(0)
                            .Item("EX17").Total += MontoD(1)
                            .Item("PGR1").Total += MontoD(2)

                        End If

                        MontoActual = OHoras.DescansoAnteriores
                        MontosT = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, MontoActual, Montos(1) + MontoD(1), Exentos)
                        MontoAnterior = MontosT(0)
                        ExentoAnterior = MontosT(1)
                        MontoGravado = MontosT(2)
                        MontosT = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, MontoActual, MontoAnterior, Exentos)

                        .Item("18").Cap1 += MontoActual
                        .Item("18").Total += MontosT(0)
                        .Item("EX18").Total += MontosT(1)
                        .Item("PGR1").Total += MontosT(2)

                    End If
                    '*SE CALCULA EN BASE SOLO A LO EXENTO

                    '*PERCEPCION EXENTA
                    .Item("EXEN").Total += .Item("EX10").Total
                    ' "EXEN" gathers the exempt totals of doubles, holidays and rest days. "EX10"
                    ' was zeroed at the start, while "EX17" and "EX18" hold their earlier values
                    ' plus this call's amounts.
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total

                End With
            Catch ex As Exception
                ' Any exception stops the calculation where it happened, and concepts already
                ' updated keep their new values.
                MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
            End Try
        End If
    End Function

    ''' <summary>
    ''' Triple pay is one eighth of the daily wage, times 3, times the hours; e.g. wage 400 and 4
    ''' hours gives 50 × 3 × 4 = 600. The whole amount is taxable, so slot 2 equals slot 0 and slot
    ''' 1 stays zero. Zero or negative hours return an all-zero array.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()

        ' Montos(3) gives four slots, 0 to 3; callers read slots 0 to 2.
        Dim Montos(3) As Double

        Try

            With mTRABAJADOR
                If Horas > 0 Then

                    Montos(0) = (.SueldoDiario / 8) * 3 * Horas
                    Montos(2) = Montos(0)
                    '*SE CALCULA LAS GRAVABLES SOLAS
                    Montos(2) = Montos(0)

                End If
            End With
            Return Montos
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Double pay is one eighth of the daily wage, times 2, times the hours. If the daily wage does
    ''' not exceed the amount from GetSalarioMinimo_, all of it is exempt and slot 2 stays zero.
    ''' Otherwise half is exempt, up to a ceiling of five times that amount times nExentos, and the
    ''' rest is taxable.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, nExentos As Integer) As Double()

        Dim Montos(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    Dim SalarioMinimoXnExentos As Double, OtroTopeEx As Double


                    '*MODIFICACION:
                    SalarioMinimoXnExentos = GetSalarioMinimo_(mTRABAJADOR,
                           mPERIODO)

                    OtroTopeEx = SalarioMinimoXnExentos * 5 * nExentos

                    Montos(0) = (.SueldoDiario / 8) * 2 * Horas
                    If .SueldoDiario <= SalarioMinimoXnExentos Then
                        Montos(1) = Montos(0)
                    Else
                        ' Example: wage 400, reference 200, nExentos 2 and 10 hours give a gross
                        ' of 400 / 8 × 2 × 10 = 1000 and a ceiling of 200 × 5 × 2 = 2000. Half is
                        ' 500, which fits, so 500 is exempt and 500 taxable. With a ceiling of
                        ' 300, the split would be 300 exempt and 700 taxable.
                        If (Montos(0) / 2) <= OtroTopeEx Then
                            Montos(1) = (Montos(0) / 2)
                            Montos(2) = (Montos(0) / 2)
                        Else
                            Montos(1) = OtroTopeEx
                            Montos(2) = Montos(0) - OtroTopeEx
                        End If
                    End If
                End If
            End With
            ' On an exception, the message is shown and the function returns Nothing, so a caller
            ' indexing the result fails inside its own handler.
            Return Montos
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rest-day pay is twice the daily wage per day, split by the same rule as
    ''' SUB_HORAS_EXTRAS_DOBLES_P_: all of it exempt at or below the GetSalarioMinimo_ amount,
    ''' otherwise half exempt up to five times that amount times nExentos.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, nExentos As Double) As Double()

        Dim Montos(3) As Double

        Try
            With mTRABAJADOR
                If Dias > 0 Then

                    Dim SalarioMinimoXnExentos As Double, OtroTopeEx As Double


                    '*MODIFICACION:
                    SalarioMinimoXnExentos = GetSalarioMinimo_(mTRABAJADOR,
                          mPERIODO)

                    OtroTopeEx = SalarioMinimoXnExentos * 5 * nExentos

                    ' Example: wage 400 and 1.5 days give 400 × 2 × 1.5 = 1200 gross.
                    Montos(0) = .SueldoDiario * 2 * Dias
                    If .SueldoDiario <= SalarioMinimoXnExentos Then
                        Montos(1) = Montos(0)
                    Else
                        If (Montos(0) / 2) <= OtroTopeEx Then
                            Montos(1) = (Montos(0) / 2)
                            Montos(2) = (Montos(0) / 2)
                        Else
                            Montos(1) = OtroTopeEx
                            Montos(2) = Montos(0) - OtroTopeEx
                        End If
                    End If

                End If
            End With
            Return Montos
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Holiday pay follows the same split, but the ceiling multiplier is recomputed from the day
    ''' count, so the nExentos argument passed in does not affect the result.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, nExentos As Double) As Double()
        Dim Montos(3) As Double
        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    Dim SalarioMinimoXnExentos As Double
                    Dim OtroTopeEx As Double
                    '*MODIFICACION:
                    SalarioMinimoXnExentos = GetSalarioMinimo_(mTRABAJADOR,
                           mPERIODO)
                    ' Rounds the day count up to a whole number: 1.5 days gives 2 and 2 days stays
                    ' 2. The ceiling is then five times the reference amount per rounded day.
                    nExentos = CDbl(IIf(Dias - Decimal.Truncate(CDec(Dias)) > 0, Decimal.Truncate(CDec(Dias)) + 1, Decimal.Truncate(CDec(Dias))))
                    OtroTopeEx = SalarioMinimoXnExentos * 5 * nExentos

                    Montos(0) = .SueldoDiario * 2 * Dias
                    If .SueldoDiario <= SalarioMinimoXnExentos Then
                        Montos(1) = Montos(0)
                    Else
                        If (Montos(0) / 2) <= OtroTopeEx Then
                            Montos(1) = (Montos(0) / 2)
                            Montos(2) = (Montos(0) / 2)
                        Else
                            Montos(1) = OtroTopeEx
                            Montos(2) = Montos(0) - OtroTopeEx
                        End If
                    End If

                End If
            End With
            Return Montos
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "12": the first nonzero of Cap1, Cap2 and Cap3 becomes the Total, all of it taxable
    ''' and added to "PGR1". With none captured, the prior Total is kept and still added.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("12").Cap1 <> 0 Then
                    .Item("12").Total = .Item("12").Cap1

                ElseIf .Item("12").Cap2 <> 0 Then
                    .Item("12").Total = .Item("12").Cap2

                ElseIf .Item("12").Cap3 <> 0 Then
                    .Item("12").Total = .Item("12").Cap3
                End If

                '* PERCEPCION GRAVADA
                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "13" follows the same rule as "12": the first nonzero capture is the fully taxable
    ''' Total added to "PGR1".
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("13").Cap1 <> 0 Then
                    .Item("13").Total = .Item("13").Cap1

                ElseIf .Item("13").Cap2 <> 0 Then
                    .Item("13").Total = .Item("13").Cap2

                ElseIf .Item("13").Cap3 <> 0 Then
                    .Item("13").Total = .Item("13").Cap3
                End If

                '* PERCEPCION GRAVADA
                .Item("PGR1").Total += .Item("13").Total
                .Item("13").Exento = 0
                .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function
#End Region
End Class
