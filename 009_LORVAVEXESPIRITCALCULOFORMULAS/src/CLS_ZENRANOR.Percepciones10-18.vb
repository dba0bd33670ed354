' Computes the pay concepts keyed "10" through "18" for one worker, writing each concept's Total,
' Exento and Gravado into the shared concept collection passed in. The taxable or full amount of
' each concept is also added to "PGR1", and exempt amounts are collected in the "EX10", "EX17",
' "EX18" and "EXEN" concepts. p_10_HORAS_EXTRAS_ merges overtime records into one record per week
' and prices each week through the private helpers. Each helper returns a Double array: index 0 is
' the amount, 1 the exempt part for this call, 2 the part to add to PGR1, and 3 the new
' accumulated exempt amount. The caller passes index 3 back in as AcumEx on the next helper call,
' so one running cap is shared across weeks and helpers. p_10_HORAS_EXTRAS_ adds into concepts 17
' and 18, while p_17_FESTIVOTRABAJADO_ and p_18_DESCANSOTRABAJADO_ assign them outright, so
' whichever runs later decides those values.
Partial Public Class CLS_ZENRANOR
    Implements I_FORMULARIO

    ''' <summary>
    ''' Does nothing when the hours collection is Nothing. Only the totals of 10, EX10 and 11 are
    ''' reset; 17, 18, EX18, PGR1 and EXEN are added to on top of their incoming values. Any
    ''' exception shows a message box and abandons the remaining steps, including the EXEN additions
    ''' at the end.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        If Not mCONCEPTOSHrs Is Nothing Then
            Try
                Dim mHORAEXTRA As CLS_TIEMPoEXTRA
                Dim mHEMP As CLS_TIEMPoEXTRA
                Dim mHORASEXTRAS As CLS_TIEMPoEXTRA_COLLECTION

                Dim HORASDIARIAS As Double
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
                Dim Resultado1() As Double
                Dim Resultado2() As Double
                Dim Resultado3() As Double
                Dim nEx As Integer

                Dim ACUMHOR As Double
                Dim SEMANA As Integer

                CONCEPTOS = mCONCEPTOS
                CONCEPTOS("10").Total = 0
                CONCEPTOS("EX10").Total = 0
                CONCEPTOS("11").Total = 0

                ' Accumulated exempt amount, threaded through every helper call across all weeks
                ' so the exempt cap is shared between doubles, festive days and rest days.
                ACUMHOR = 0

                mHORASEXTRAS = New CLS_TIEMPoEXTRA_COLLECTION

                ' Merging compares each record's week only with the previous record's week, so
                ' records of one week must arrive consecutively to be summed into a single entry
                ' keyed by the week number as text.
                For Each mHEMP In mCONCEPTOSHrs

                    If Not mHEMP.Semana = SEMANA Then
                        mHORAEXTRA = New CLS_TIEMPoEXTRA
                        mHORAEXTRA.ClaveConcepto = mHEMP.Semana.ToString
                        mHORASEXTRAS.Add(mHORAEXTRA)
                    Else
                        ' Same week as the previous record: fetch the merged entry by its text key
                        ' and keep summing into it.
                        mHORAEXTRA = mHORASEXTRAS.Item(mHEMP.Semana.ToString)
                    End If

                    With mHORAEXTRA
                        .DescansoActuales += mHEMP.DescansoActuales
                        .DescansoAnteriores += mHEMP.DescansoAnteriores
                        .DescansoTotal += mHEMP.DescansoTotal

                        .FestivoActual += mHEMP.FestivoActual
                        .FestivoAnteriores += mHEMP.FestivoAnteriores
                        .FestivoTotal += mHEMP.FestivoTotal

                        .HorasExtraActuales += mHEMP.HorasExtraActuales
                        .HorasExtraAnteriores += mHEMP.HorasExtraAnteriores
                        .HorasExtraTotales += mHEMP.HorasExtraTotales
                        .ClavePeriodo = mHEMP.ClavePeriodo
                        .Semana = mHEMP.Semana
                        ' A merged week counts as truncated if any of its records is.
                        .IsSemanaTrunca = .IsSemanaTrunca Or mHEMP.IsSemanaTrunca

                    SEMANA = mHEMP.Semana

                    End With

                Next

                ' Second pass prices each merged week in collection order, which is also the order
                ' in which ACUMHOR grows.
                For Each mHEMP In mHORASEXTRAS
                    HORASDIARIAS = 1
                    ' nEx is 9, so the first 9 hours of a week are doubles and the rest are
                    ' triples; 12 hours gives 9 doubles and 3 triples, while 6 hours gives 6
                    ' doubles and 0 triples.
                    nEx = (9 * HORASDIARIAS)
                    With mHEMP
                        .HorasExtraDobles += IIf(mHEMP.HorasExtraActuales >= nEx, nEx, mHEMP.HorasExtraActuales)
                        .HorasExtraTriples += IIf(mHEMP.HorasExtraActuales >= nEx, mHEMP.HorasExtraActuales - nEx, 0)

                        ' Truncated weeks are skipped entirely and add nothing to any concept or
                        ' to ACUMHOR.
                        If Not mHEMP.IsSemanaTrunca Then
                            ' HORASDIARIAS is passed as nExentos, so the doubles cap is the
                            ' minimum wage × 5 × 1.
                            Resultado1 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mHEMP.HorasExtraDobles, 0, HORASDIARIAS, ACUMHOR)
                            CONCEPTOS("10").Cap1 += mHEMP.HorasExtraDobles
                            CONCEPTOS("10").Total += Resultado1(0)
                            CONCEPTOS("EX10").Total += Resultado1(1)
                            CONCEPTOS("PGR1").Total += Resultado1(2)

                            ' Adds nothing when no amount was priced, adds 0.01 when an amount was
                            ' priced but its exempt part is zero, and otherwise adds the exempt
                            ' part.
                            CONCEPTOS("10").Exento += IIf(Resultado1(0) = 0, 0, IIf(Resultado1(1) = 0, 0.01, Resultado1(1)))
                            ' Gravado is recomputed from the running Total and Exento after each
                            ' week, so it always reflects all weeks seen so far.
                            CONCEPTOS("10").Gravado = CONCEPTOS("10").Total - CONCEPTOS("10").Exento
                            ' ACUMHOR only moves when something was priced, because a zero-hour
                            ' call returns an all-zero array whose index 3 would reset the
                            ' accumulator.
                            ACUMHOR = IIf(Resultado1(0) = 0, ACUMHOR, Resultado1(3))

                            ' Triples carry no exemption; their whole amount goes to PGR1 and
                            ' concept 11 stays fully taxable.
                            Resultado2 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mHEMP.HorasExtraTriples)
                            CONCEPTOS("11").Cap1 += mHEMP.HorasExtraTriples
                            CONCEPTOS("11").Total += Resultado2(0)
                            CONCEPTOS("PGR1").Total += Resultado2(2)
                            CONCEPTOS("11").Exento = 0
                            CONCEPTOS("11").Gravado = CONCEPTOS("11").Total - CONCEPTOS("11").Exento

                            ' Festive days use the same ACUMHOR, but SUB_FESTIVO_ sets its own cap
                            ' from the number of days.
                            Resultado3 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, .FestivoActual, 0, HORASDIARIAS, ACUMHOR)
                            CONCEPTOS("17").Cap1 += .FestivoActual
                            CONCEPTOS("17").Total += Resultado3(0)
                            ' The test is on the running Total, so once any week has priced
                            ' festive days, each later week adds to Exento, 0.01 when its own
                            ' exempt part is zero.
                            If CONCEPTOS("17").Total <> 0 Then
                                CONCEPTOS("17").Exento += IIf(Resultado3(1) = 0, 0.01, Resultado3(1))
                                CONCEPTOS("17").Gravado = CONCEPTOS("17").Total - CONCEPTOS("17").Exento
                                ' EX17 is assigned the cumulative Exento of 17, so it holds the
                                ' latest running value rather than a sum of per-week additions.
                                CONCEPTOS("EX17").Total = CONCEPTOS("17").Exento
                                ACUMHOR = IIf(Resultado3(0) = 0, ACUMHOR, Resultado3(3))
                            End If

                            Resultado3 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, .DescansoActuales, 0, HORASDIARIAS, ACUMHOR)
                            CONCEPTOS("18").Cap1 += .DescansoActuales
                            CONCEPTOS("18").Total += Resultado3(0)
                            If CONCEPTOS("18").Total <> 0 Then
                                CONCEPTOS("18").Exento += IIf(Resultado3(1) = 0, 0.01, Resultado3(1))
                                CONCEPTOS("18").Gravado = CONCEPTOS("18").Total - CONCEPTOS("18").Exento
                                ' EX18 adds the helper's exempt part without the 0.01, so it can
                                ' differ from the Exento of 18.
                                CONCEPTOS("EX18").Total += Resultado3(1)
                                ACUMHOR = IIf(Resultado3(0) = 0, ACUMHOR, Resultado3(3))
                            End If
                        End If
                    End With

                Next

                ' Runs once after all weeks; EX17 and EX18 include any values they held before
                ' this call.
                CONCEPTOS("EXEN").Total += CONCEPTOS("EX10").Total
                CONCEPTOS("EXEN").Total += CONCEPTOS("EX17").Total
                CONCEPTOS("EXEN").Total += CONCEPTOS("EX18").Total

            Catch ex As Exception
                MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
            End Try
        End If
    End Function

    ''' <summary>
    ''' Amount is SueldoDiario / 8 × 3 × Horas, e.g. 400 / 8 = 50, × 3 = 150, × 3 hours = 450.
    ''' Indexes 1 and 3 stay 0, and zero or negative hours return an all-zero array.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim Resultado(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    Resultado(0) = ((.SueldoDiario / 8) * 3) * Horas
                    Resultado(2) = Resultado(0)
                    Resultado(2) = Resultado(0)
                End If
            End With
            Return Resultado
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Amount is SueldoDiario / 8 × 2 × Horas. Half of it is exempt up to the cap Pesos = minimum
    ''' wage × 5 × nExentos, and the running exempt total AcumEx is clamped at Pesos. The array has
    ''' five slots; only indexes 0 to 3 are written.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal Horas As Double,
                                           ByVal MontoAnterior As Double,
                                           ByVal nExentos As Integer,
                                           ByVal AcumEx As Double) As Double()

        Dim SUELDOMINIMO As Double
        Dim Pesos As Double
        Dim Resultado(4) As Double

        Try
            With mTRABAJADOR
                ' Zero or negative hours leave every slot at 0.
                If Horas > 0 Then
                    SUELDOMINIMO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    Pesos = SUELDOMINIMO * 5 * nExentos

                    ' Example: SueldoDiario 400 and 9 hours give 400 / 8 × 2 × 9 = 900.
                    Resultado(0) = ((.SueldoDiario / 8) * 2) * Horas

                    ' At or below the minimum wage, the whole amount is exempt and index 2 stays
                    ' 0; the cap clamp below still applies.
                    If .SueldoDiario <= SUELDOMINIMO Then
                        Resultado(1) = Resultado(0)
                        Resultado(3) = Resultado(0)
                    ElseIf (Resultado(0) / 2) <= Pesos Then
                        Resultado(1) = (Resultado(0) / 2)
                        Resultado(2) = (Resultado(0) / 2)
                        Resultado(3) = (Resultado(0) / 2)
                    Else
                        Resultado(1) = Pesos
                        Resultado(2) = Resultado(0) - Pesos
                        Resultado(3) = Pesos
                    End If

                    ' Keeps the accumulated exempt at or under Pesos. With the 450-per-week
                    ' example, AcumEx goes 0 → 450 → 900; in the third week 900 + 450 > 1000, so
                    ' exempt becomes 100 and index 3 becomes 1000. A negative remainder is floored
                    ' at 0.
                    If (AcumEx + Resultado(3)) > Pesos Then
                        Resultado(1) = Pesos - AcumEx
                        If Resultado(1) < 0 Then
                            Resultado(1) = 0
                        End If
                        Resultado(3) = Pesos
                    Else
                        Resultado(3) = AcumEx + Resultado(3)
                    End If

                End If
            End With
            Return Resultado
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same split and clamp as the doubles helper, but the amount is SueldoDiario × 2 × Dias (300
    ''' and 1 day give 600), and the cap uses the nExentos passed by the caller.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal Dias As Double,
                                   ByVal MontoAnterior As Double,
                                   ByVal nExentos As Double,
                                   ByVal AcumEx As Double) As Double()
        Dim SUELDOMINIMO As Double
        Dim Pesos As Double
        Dim Resultado(4) As Double

        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    SUELDOMINIMO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    Pesos = SUELDOMINIMO * 5 * nExentos

                    Resultado(0) = (.SueldoDiario * 2) * Dias

                    If .SueldoDiario <= SUELDOMINIMO Then
                        Resultado(1) = Resultado(0)
                        Resultado(3) = Resultado(0)
                    ElseIf (Resultado(0) / 2) <= Pesos Then
                        Resultado(1) = (Resultado(0) / 2)
                        Resultado(2) = (Resultado(0) / 2)
                        Resultado(3) = (Resultado(0) / 2)
                    Else
                        Resultado(1) = Pesos
                        Resultado(2) = Resultado(0) - Pesos
                        Resultado(3) = Pesos
                    End If

                    If (AcumEx + Resultado(3)) > Pesos Then
                        Resultado(1) = Pesos - AcumEx
                        If Resultado(1) < 0 Then
                            Resultado(1) = 0
                        End If
                        Resultado(3) = Pesos
                    Else
                        Resultado(3) = AcumEx + Resultado(3)
                    End If
                End If
            End With
            Return Resultado
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same split and clamp as SUB_DESCANSO_, except the cap ignores the nExentos argument and is
    ''' derived from the number of days.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal Dias As Double,
                                   ByVal MontoAnterior As Double,
                                   ByVal nExentos As Double,
                                   ByVal AcumEx As Double) As Double()
        Dim SUELDOMINIMO As Double
        Dim Pesos As Double
        Dim Resultado(4) As Double

        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    SUELDOMINIMO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                    ' Rounds fractional days up: 1.5 gives 2, 2.0 gives 2 and 0.5 gives 1. With
                    ' minimum wage 200, 1.5 days gives a cap Pesos of 200 × 5 × 2 = 2000.
                    nExentos = (IIf((Dias - Decimal.Truncate(Dias)) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias)))
                    Pesos = SUELDOMINIMO * 5 * nExentos

                    Resultado(0) = (.SueldoDiario * 2) * Dias

                    If .SueldoDiario <= SUELDOMINIMO Then
                        Resultado(1) = Resultado(0)
                        Resultado(3) = Resultado(0)
                    ElseIf (Resultado(0) / 2) <= Pesos Then
                        Resultado(1) = (Resultado(0) / 2)
                        Resultado(2) = (Resultado(0) / 2)
                        Resultado(3) = (Resultado(0) / 2)
                    Else
                        Resultado(1) = Pesos
                        Resultado(2) = Resultado(0) - Pesos
                        Resultado(3) = Pesos
                    End If

                    If (AcumEx + Resultado(3)) > Pesos Then
                        Resultado(1) = Pesos - AcumEx
                        If Resultado(1) < 0 Then
                            Resultado(1) = 0
                        End If
                        Resultado(3) = Pesos
                    Else
                        Resultado(3) = AcumEx + Resultado(3)
                    End If
                End If
            End With
            Return Resultado
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses Cap1 as the Total only when the concept was captured; otherwise the incoming Total is
    ''' kept. Either way the amount is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1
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
    ''' A nonzero Cap1 is multiplied by the daily salary and Cap2 is added as a fixed amount: Cap1
    ''' 2, SueldoDiario 350 and Cap2 100 give 800. When Cap1 is zero, the existing Total is kept and
    ''' Cap2 is added on top of it.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            With mTRABAJADOR
                CONCEPTOS = mCONCEPTOS

                If CONCEPTOS("12").Cap1 <> 0 Then
                    CONCEPTOS("12").Total = CONCEPTOS("12").Cap1 * .SueldoDiario
                End If
                CONCEPTOS("12").Total += CONCEPTOS("12").Cap2

                CONCEPTOS("PGR1").Total += CONCEPTOS("12").Total

                CONCEPTOS("12").Exento = 0
                CONCEPTOS("12").Gravado = CONCEPTOS("12").Total - CONCEPTOS("12").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as concept 12: Cap1 days at the daily salary plus Cap2, fully taxable and added
    ''' to PGR1.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            With mTRABAJADOR
                CONCEPTOS = mCONCEPTOS
                If CONCEPTOS("13").Cap1 <> 0 Then
                    CONCEPTOS("13").Total = CONCEPTOS("13").Cap1 * .SueldoDiario
                End If
                CONCEPTOS("13").Total += CONCEPTOS("13").Cap2

                CONCEPTOS("PGR1").Total += CONCEPTOS("13").Total

                CONCEPTOS("13").Exento = 0
                CONCEPTOS("13").Gravado = CONCEPTOS("13").Total - CONCEPTOS("13").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 is the taxable part and Cap2 the exempt part: 1000 and 200 give Total 1200, with 1000
    ''' added to PGR1 and 200 to EXEN.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim GRAV As Double
        Dim EX As Double

        Try
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("14").Cap1 <> 0 Then
                GRAV = CONCEPTOS("14").Cap1
            End If
            If CONCEPTOS("14").Cap2 <> 0 Then
                EX = CONCEPTOS("14").Cap2
            End If
            CONCEPTOS("14").Total = GRAV + EX

            CONCEPTOS("PGR1").Total += GRAV
            CONCEPTOS("EXEN").Total += EX

            CONCEPTOS("14").Exento = EX
            CONCEPTOS("14").Gravado = GRAV
        Catch exc As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Both branches leave Total at Cap1 × SueldoDiario × 2 before Cap2 is added, since a zero Cap1
    ''' gives 0 either way. For example, Cap1 1 and SueldoDiario 400 give 800.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            With mTRABAJADOR
                CONCEPTOS = mCONCEPTOS

                If CONCEPTOS("15").Capturado Then
                    If CONCEPTOS("15").Cap1 <> 0 Then
                        CONCEPTOS("15").Total = CONCEPTOS("15").Cap1 * (.SueldoDiario * 2)
                    Else
                        CONCEPTOS("15").Total = 0
                    End If
                Else
                    CONCEPTOS("15").Total = CONCEPTOS("15").Cap1 * (.SueldoDiario * 2)
                End If
                CONCEPTOS("15").Total += CONCEPTOS("15").Cap2

                CONCEPTOS("PGR1").Total += CONCEPTOS("15").Total

                CONCEPTOS("15").Exento = 0
                CONCEPTOS("15").Gravado = CONCEPTOS("15").Total - CONCEPTOS("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as concepts 12 and 13, applied to concept 16.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            With mTRABAJADOR
                CONCEPTOS = mCONCEPTOS
                If CONCEPTOS("16").Cap1 <> 0 Then
                    CONCEPTOS("16").Total = (CONCEPTOS("16").Cap1 * .SueldoDiario)
                End If
                CONCEPTOS("16").Total += CONCEPTOS("16").Cap2
                CONCEPTOS("PGR1").Total += CONCEPTOS("16").Total
                CONCEPTOS("16").Exento = 0
                CONCEPTOS("16").Gravado = CONCEPTOS("16").Total - CONCEPTOS("16").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 is taken as the amount directly, fully taxable; any previous Total is overwritten.
    ''' </summary>
    Public Function p_16A_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS
            CONCEPTOS("16A").Total = CONCEPTOS("16A").Cap1
            CONCEPTOS("PGR1").Total += CONCEPTOS("16A").Total

            CONCEPTOS("16A").Exento = 0
            CONCEPTOS("16A").Gravado = CONCEPTOS("16A").Total - CONCEPTOS("16A").Exento

        Catch ex As Exception
            MessageBox.Show("p_16A_EVENTOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same as 16A: Cap1 becomes the Total, fully taxable, and is added to PGR1.
    ''' </summary>
    Public Function p_16B_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS
            CONCEPTOS("16B").Total = CONCEPTOS("16B").Cap1
            CONCEPTOS("PGR1").Total += CONCEPTOS("16B").Total

            CONCEPTOS("16B").Exento = 0
            CONCEPTOS("16B").Gravado = CONCEPTOS("16B").Total - CONCEPTOS("16B").Exento

        Catch ex As Exception
            MessageBox.Show("p_16B_PMOMES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is Cap1 days at twice the daily salary plus Cap2, and it overwrites what
    ''' p_10_HORAS_EXTRAS_ accumulated in concept 17. Half of the Total is exempt, capped at 5 × the
    ''' minimum wage when Cap1 is under 2 and at 10 × the minimum wage otherwise.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim SALARIOMINIMO As Double

        Try
            With mTRABAJADOR
                CONCEPTOS = mCONCEPTOS

                SALARIOMINIMO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                CONCEPTOS("17").Total = ((CONCEPTOS("17").Cap1 * .SueldoDiario) * 2) + CONCEPTOS("17").Cap2

                CONCEPTOS("PGR1").Total += CONCEPTOS("17").Total

                CONCEPTOS("17").Exento = 0
                ' With minimum wage 200 and SueldoDiario 500, Cap1 1 gives Total 1000 and half is
                ' 500 ≤ 1000, so 500 is exempt. With SueldoDiario 1000, Cap1 3 gives 6000; half is
                ' 3000 > 2000, so 2000 is exempt and 4000 is taxable.
                If CONCEPTOS("17").Cap1 < 2 Then
                    If (CONCEPTOS("17").Total / 2) > (SALARIOMINIMO * 5) Then
                        CONCEPTOS("17").Exento = (SALARIOMINIMO * 5)
                    Else
                        CONCEPTOS("17").Exento = (CONCEPTOS("17").Total / 2)
                    End If
                Else
                    If (CONCEPTOS("17").Total / 2) > (SALARIOMINIMO * 10) Then
                        CONCEPTOS("17").Exento = (SALARIOMINIMO * 10)
                    Else
                        CONCEPTOS("17").Exento = (CONCEPTOS("17").Total / 2)
                    End If

                End If

                ' EX17 is assigned rather than added, replacing any value set earlier in the run.
                CONCEPTOS("EX17").Total = CONCEPTOS("17").Exento
                CONCEPTOS("17").Gravado = CONCEPTOS("17").Total - CONCEPTOS("17").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rules as p_17_FESTIVOTRABAJADO_ applied to concept 18, overwriting its Total and EX18.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim SALARIOMINIMO As Double

        Try
            With mTRABAJADOR
                CONCEPTOS = mCONCEPTOS

                SALARIOMINIMO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                CONCEPTOS("18").Total = ((CONCEPTOS("18").Cap1 * .SueldoDiario) * 2) + CONCEPTOS("18").Cap2

                CONCEPTOS("PGR1").Total += CONCEPTOS("18").Total

                CONCEPTOS("18").Exento = 0
                ' Cap1 under 2 caps the exempt half at 5 × the minimum wage; 2 or more raises the
                ' cap to 10 ×.
                If CONCEPTOS("18").Cap1 < 2 Then
                    If (CONCEPTOS("18").Total / 2) > (SALARIOMINIMO * 5) Then
                        CONCEPTOS("18").Exento = (SALARIOMINIMO * 5)
                    Else
                        CONCEPTOS("18").Exento = (CONCEPTOS("18").Total / 2)
                    End If
                Else
                    If (CONCEPTOS("18").Total / 2) > (SALARIOMINIMO * 10) Then
                        CONCEPTOS("18").Exento = (SALARIOMINIMO * 10)
                    Else
                        CONCEPTOS("18").Exento = (CONCEPTOS("18").Total / 2)
                    End If
                End If

                ' EX18 is assigned, so values added to it by p_10_HORAS_EXTRAS_ are replaced.
                CONCEPTOS("EX18").Total = CONCEPTOS("18").Exento
                CONCEPTOS("18").Gravado = CONCEPTOS("18").Total - CONCEPTOS("18").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

End Class
