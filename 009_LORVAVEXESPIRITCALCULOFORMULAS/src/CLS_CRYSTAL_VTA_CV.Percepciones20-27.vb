' Computes vacation-related pay and several fixed payroll items for one worker and one period,
' writing results into a concept collection keyed by code strings. Each method fills a concept's
' Total from captured inputs (Capturado, Cap1 to Cap3), day counts or rows of
' MOD_TABLAS.dbTIPOSINTEGRACION, then splits it into Exento and Gravado, and most methods also add
' Total into the PGR1 accumulator. The vacation premium (21) enters through
' p_21_PRIMA_VACACIONAL_, which handles a captured value itself or hands off to a proportional,
' anniversary or captured variant chosen by gPARAMS02.TipoPrimaVacacional. Those variants cap the
' exemption at fifteen daily UMA or minimum wages, less what the annual collection already holds
' in EX21, and add EX21 into EXEN. Order matters: the proportional variant reads the totals of 20
' and 20A, and 20A marks 21 as captured, which changes the branch 21 takes afterwards.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_CRYSTAL_VTA_CV
    Implements I_FORMULARIO

#Region "Percepciones"

    ''' <summary>
    ''' Vacation pay (20): days times the worker's daily salary, fully taxable. It returns nothing
    ''' and writes its results into 20, DVAC and PGR1 in mCONCEPTOS. For example, 6 captured days at
    ''' a daily salary of 500 give a Total of 3000.
    ''' </summary>
    Public Function p_20_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc,
                                       mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    ' When 20 is captured, a nonzero Cap1 counts days and Cap2 is a direct amount.
                    ' The day count is copied into DVAC.Cap1 so that other concepts see the same
                    ' vacation days.
                    If .Item("20").Capturado Then
                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = .Item("20").Cap1 * (mTRABAJADOR.SueldoDiario)
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    Else
                        ' When 20 is not captured, DVAC.Total supplies the days, and they are
                        ' stored back in 20.Cap1. Zero or negative DVAC leaves 20.Total as it
                        ' already was.
                        If .Item("DVAC").Total > 0 Then
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                            .Item("20").Cap1 = .Item("DVAC").Total
                        End If
                    End If

                    ' PGR1 is incremented on every path, including when no branch set 20.Total, so
                    ' a calculation run more than once for the same collection adds again.
                    .Item("PGR1").Total += .Item("20").Total
                    ' Vacation pay carries no exemption here, so Gravado always equals Total.
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento

                End With
            End With

        Catch ex As Exception
            ' Any exception stops the calculation partway and only shows a message box. Values
            ' already written into the concepts stay in place.
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try

    End Function

    '20A. VACACIONES PROPORCION DE NOMINA
    Public Function p_20A_VacacionesProporcionNom(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Vacation pay accrued in proportion to the nominal days (20A): the yearly vacation days
        ' for the worker's seniority, divided by 365, times the paid days and the daily salary.
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        Dim miRows() As DataRow
                        Dim PorcentajeVacaciones As Double
                        Dim NumeroDias As Integer
                        Dim MesCompleto As Integer
                        ' Day count of the month that holds the period start, used only to detect
                        ' 31-day months.
                        Dim DiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        ' One extra paid day (MesCompleto = 1) is added only in a 31-day month
                        ' when the period category starts with "Q", the period closes the month,
                        ' the worker type starts with "C" and PagoConfianza is set. Every other
                        ' case adds zero.
                        If DiasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                            MesCompleto = 1
                        End If

                        ' Completed years served up to the period end, plus one. A hire in December
                        ' and a period ending the next January give 0 + 1 = 1. The result is the
                        ' seniority key for the lookup, not a count of
                        ' days.
                        NumeroDias = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        ' The filter is built by string concatenation from the trimmed worker type
                        ' and the seniority key. Both columns are compared as text.
                        miRows = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & NumeroDias & "'")
                        PorcentajeVacaciones = 0
                        ' With no matching row the percentage stays 0, so 20A.Total and 21.Cap1
                        ' become 0.
                        If miRows.Length > 0 Then
                            Dim DiasVacaciones As Integer = miRows(0).Item("dias_vacaciones")
                            Dim PorPrimaVaca As Double = miRows(0).Item("porcentaje_prima")
                            ' With 12 vacation days the factor is 12 / 365, about 0.032877. With
                            ' 15 nominal days, 0 pending days and MesCompleto 1, the result is
                            ' 0.032877 × 16 × 500 ≈ 263.01.
                            PorcentajeVacaciones = DiasVacaciones / 365
                        End If

                        ' This marks 21 as captured with Cap1 set to the fraction, not to days. If
                        ' 21 runs after this, p_21_PRIMA_VACACIONAL_ takes its captured branch and
                        ' multiplies this fraction by the salary and f_pvaca.
                        .Item("21").Cap1 = PorcentajeVacaciones
                        .Item("21").Capturado = True
                        .Item("20A").Cap1 = PorcentajeVacaciones
                        ' DNOM and DPEND must already be computed in this run. 20A is fully
                        ' taxable and, unlike 20, is not added to PGR1 here.
                        .Item("20A").Total = PorcentajeVacaciones * (.Item("DNOM").Total + .Item("DPEND").Total + MesCompleto) * mTRABAJADOR.SueldoDiario
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try

    End Function

    '21. PRIMA VACACIONAL
    Public Function p_21_PRIMA_VACACIONAL_(mTRABAJADOR As CLS_TRABAJADORc,
                                           mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        ' Entry point for the vacation premium (21). A captured 21 is priced and its exemption
        ' split here. Otherwise the work goes to the variant selected by TipoPrimaVacacional.
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        With mCONCEPTOS

                            Dim ConceptoAnual As CLS_CONCEPTO
                            ' The exemption cap is 15 daily UMA when the concept's Exento_UMA flag
                            ' is set, otherwise 15 daily minimum wages. If UMA_Diario were 100,
                            ' the cap would be 1500.
                            Dim LimiteExento As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                            ' Pricing priority: a nonzero Cap1 gives days × daily salary × f_pvaca
                            ' percent, then a nonzero Cap2 gives a direct amount, otherwise 0. For
                            ' example, 12 × 500 × 25 / 100 = 1500.
                            If .Item("21").Capturado Then
                                If .Item("21").Cap1 <> 0 Then
                                    .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                                ElseIf .Item("21").Cap2 <> 0 Then
                                    .Item("21").Total = .Item("21").Cap2
                                Else
                                    .Item("21").Total = 0
                                End If

                                ' EX21 is reset first. A zero or negative premium then leaves no
                                ' exemption from an earlier run.
                                .Item("EX21").Total = 0

                                ' Exemption is only worked out for a positive premium. For zero or
                                ' negative premiums, EX21 stays at the zero set just above, and
                                ' 21.Exento and 21.Gravado are not touched.
                                If .Item("21").Total > 0 Then
                                    ' Without an annual collection there is no prior exemption to
                                    ' subtract, so the full cap applies in the Else branch below.
                                    If Not mCONCEPTOSANUALES Is Nothing Then
                                        ConceptoAnual = mCONCEPTOSANUALES("EX21")
                                        Dim EX21 As Double
                                        ' In the first period of the year the full cap is
                                        ' available. In later periods it is the cap minus the EX21
                                        ' already accumulated for the year.
                                        If mPERIODO.IsAnioInicio Then
                                            EX21 = LimiteExento
                                        Else
                                            ' When the cap and the annual accumulation print
                                            ' identically as text, the remaining exemption is set
                                            ' to 0 directly instead of subtracting.
                                            If LimiteExento.ToString = ConceptoAnual.AcumuladoAnual.ToString Then
                                                EX21 = 0
                                            Else
                                                EX21 = LimiteExento - ConceptoAnual.AcumuladoAnual
                                            End If
                                        End If
                                        ' If the accumulation already exceeds the cap, the
                                        ' remainder is clamped at zero rather than going negative.
                                        If EX21 < 0 Then EX21 = 0
                                        ' A premium below the remaining exemption is fully exempt.
                                        ' For example, with 1000 left and a premium of 800, Exento
                                        ' is 800 and Gravado is 0.
                                        If EX21 > .Item("21").Total And .Item("21").Total > 0 Then
                                            .Item("EX21").Total = .Item("21").Total
                                            .Item("21").Exento = .Item("21").Total
                                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                        ElseIf EX21 > .Item("21").Total And .Item("21").Total < 0 Then
                                            .Item("EX21").Total = 0
                                            .Item("21").Exento = 0
                                            .Item("21").Gravado = .Item("21").Total
                                        Else
                                            ' Otherwise the remainder is exempt and the excess is
                                            ' taxed. With a cap of 1600, 600 already accumulated
                                            ' and a premium of 1500, the remainder is 1000, so
                                            ' Exento is 1000 and Gravado is 500.
                                            If EX21 > 0 Then
                                                .Item("EX21").Total = EX21
                                                .Item("21").Exento = EX21
                                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                            Else
                                                .Item("EX21").Total = 0
                                                .Item("21").Exento = 0
                                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                            End If
                                        End If
                                    Else
                                    ' No annual data: exempt up to the cap, and the rest is
                                    ' taxable.
                                    If .Item("21").Total > LimiteExento And .Item("21").Total > 0 Then
                                        .Item("EX21").Total = LimiteExento
                                        .Item("21").Exento = LimiteExento
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If
                                    End If
                                End If
                            Else
                                ' An uncaptured 21 is handled only for "P", "A" or "C". Any other
                                ' value leaves 21 and EX21 as they were. The captured branch above
                                ' does not add EX21 into EXEN, while each variant does.
                                If gPARAMS02.TipoPrimaVacacional = "P" Then
                                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                End If
                            End If

                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Proportional vacation premium: a percentage of the vacation pay already computed in 20 and
    ''' 20A, followed by the same capped exemption split. EX21 is then added into EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        With mCONCEPTOS
                            Dim ConceptoAnual As CLS_CONCEPTO
                            Dim EX21 As Double
                            Dim LimiteExento As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                            If .Item("21").Capturado Then
                                If .Item("21").Cap1 <> 0 Then
                                    .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                                ElseIf .Item("21").Cap2 <> 0 Then
                                    .Item("21").Total = .Item("21").Cap2
                                ' A third capture option applies only when Cap1 and Cap2 are zero:
                                ' Cap3 is a percentage of the 20 plus 20A totals. For example,
                                ' 3000 plus 263.01 at 25% gives 815.75.
                                ElseIf .Item("21").Cap3 <> 0 Then
                                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                                Else
                                    .Item("21").Total = 0
                                End If
                            Else
                                ' When 21 is not captured, the premium is the worker's f_pvaca
                                ' percent of the 20 plus 20A totals, so both must be computed
                                ' earlier in the same run.
                                .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                                ' 21.Cap1 becomes the sum of the two Cap1 values. For 20 that is
                                ' days, and for 20A it is the yearly fraction.
                                .Item("21").Cap1 = (.Item("20").Cap1 + .Item("20A").Cap1)
                            End If

                            '<<CALCULO DE IMPUESTO
                            If Not mCONCEPTOSANUALES Is Nothing Then

                                ' The EX21 entry in the annual collection holds the exemption
                                ' already granted this year, read through AcumuladoAnual.
                                ConceptoAnual = mCONCEPTOSANUALES("EX21")

                                ' The remaining exemption is worked out as in
                                ' p_21_PRIMA_VACACIONAL_: the full cap in the year's first period,
                                ' zero when the text forms match, otherwise the cap minus the
                                ' accumulation.
                                If mPERIODO.IsAnioInicio Then
                                    EX21 = LimiteExento
                                Else
                                    If LimiteExento.ToString = ConceptoAnual.AcumuladoAnual.ToString Then
                                        EX21 = 0
                                    Else
                                        EX21 = LimiteExento - ConceptoAnual.AcumuladoAnual
                                    End If
                                End If

                                If EX21 < 0 Then EX21 = 0

                                ' Here there is no positive-premium guard, so the comparison also
                                ' runs for zero or negative premiums. With a positive remainder
                                ' and a negative total, the first branch makes Exento equal to the
                                ' negative total.
                                If EX21 > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                ElseIf EX21 > 0 Then
                                    .Item("EX21").Total = EX21
                                    .Item("21").Exento = EX21
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = 0
                                    .Item("21").Exento = 0
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            Else
                                ' Without annual data the premium is exempt up to the cap. Only
                                ' this below-cap branch also changes PGR1, by the premium minus
                                ' the cap.
                                If LimiteExento > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("PGR1").Total += (.Item("21").Total - LimiteExento)
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = LimiteExento
                                    .Item("21").Exento = LimiteExento
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If

                            ' EXEN gains whatever EX21 holds after the split, so running this more
                            ' than once adds it again.
                            .Item("EXEN").Total += .Item("EX21").Total

                        End With
                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Anniversary vacation premium: the premium is computed only when the worker's hiring
    ''' anniversary in the period's fiscal year falls inside the configured window, and only in the
    ''' period that window assigns.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        With mCONCEPTOS
                            Dim EXVaca, FVacaLey As Integer
                            EXVaca = 0
                            FVacaLey = 0

                            Dim ConceptoAnual As CLS_CONCEPTO
                            Dim EX21 As Double
                            Dim LimiteExento As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)


                            ' A missing hire date falls back to the registration date.
                            Dim FechaIngreso As Date = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                            ' A February 29 hire is moved to February 28 in non-leap periods, so
                            ' the anniversary text built next names a real day.
                            If Not mPERIODO.IsBisiesto And FechaIngreso.Day.ToString = "29" And FechaIngreso.Month.ToString = "2" Then
                                FechaIngreso = FechaIngreso.AddDays(-1)
                            End If
                            ' The anniversary is built as day/month/fiscal year text and is
                            ' compared with Date values below through implicit conversion.
                            Dim FECHA_ANIVERSARIO As String = FechaIngreso.Day.ToString & "/" & FechaIngreso.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim
                            Dim AntiguedadX As Double
                            Dim miRows As DataRow()
                            Dim FLimiteIniVac As Date
                            Dim FLimiteFinVac As Date
                            Dim FirstDay As Boolean = False

                            ' "PA" uses the period itself as the window, and every such period
                            ' qualifies.
                            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                                FLimiteIniVac = mPERIODO.FechaInicial
                                FLimiteFinVac = mPERIODO.FechaFinal
                                FirstDay = True
                            End If
                            ' "IM" and "FM" use the whole accumulation month as the window. Only
                            ' the month's opening period ("IM") or closing period ("FM")
                            ' qualifies. Any other frequency code leaves FirstDay False and skips
                            ' the calculation.
                            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                                FLimiteIniVac = "1/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                                FLimiteFinVac = mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                                If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then FirstDay = True
                                If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then FirstDay = True
                            End If

                            ' The worker's own vacation days and premium percentage are the
                            ' defaults. A matching table row below replaces them. Both are held as
                            ' Integer.
                            EXVaca = mTRABAJADOR.f_vaca
                            FVacaLey = mTRABAJADOR.f_pvaca

                            ' Qualifying needs the right period, a hire date before the window
                            ' start, and the anniversary on or between the window's first and last
                            ' days.
                            If FirstDay And FechaIngreso < FLimiteIniVac And FLimiteIniVac <= FECHA_ANIVERSARIO And FLimiteFinVac >= FECHA_ANIVERSARIO Then
                                ' Seniority is counted up to two months before the period start,
                                ' as whole years (days / 365, truncated) plus one. For example,
                                ' 1100 days gives 3.01, which becomes 3, plus one is 4.
                                AntiguedadX = (DateDiff(DateInterval.Day, FechaIngreso, mPERIODO.FechaInicial.AddMonths(-2)) / 365)
                                AntiguedadX = Convert.ToDouble(Decimal.Truncate(AntiguedadX))
                                AntiguedadX = AntiguedadX + 1
                                ' The lookup uses the same table and columns as in 20A, keyed by
                                ' worker type and the seniority computed above.
                                miRows = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & AntiguedadX & "'")
                                If miRows.Length > 0 Then
                                    EXVaca = miRows(0).Item("dias_vacaciones")
                                    FVacaLey = miRows(0).Item("porcentaje_prima")
                                End If
                                ' Premium = vacation days × daily salary × percentage / 100. For
                                ' example, 12 × 500 × 25 / 100 = 1500. The day count is stored in
                                ' 21.Cap1.
                                .Item("21").Total = EXVaca * mTRABAJADOR.SueldoDiario * (FVacaLey / 100)
                                .Item("21").Cap1 = EXVaca

                                '<<CALCULO DE IMPUESTO 
                                If Not mCONCEPTOSANUALES Is Nothing Then
                                    ConceptoAnual = mCONCEPTOSANUALES("EX21")
                                    If mPERIODO.IsAnioInicio Then
                                        EX21 = LimiteExento
                                    Else
                                        ' Same exemption rules as the other variants. Here both
                                        ' text forms are trimmed before they are compared.
                                        If LimiteExento.ToString.Trim = ConceptoAnual.AcumuladoAnual.ToString.Trim Then
                                            EX21 = 0
                                        Else
                                            EX21 = LimiteExento - ConceptoAnual.AcumuladoAnual
                                        End If
                                    End If

                                    If EX21 < 0 Then EX21 = 0
                                    If EX21 > .Item("21").Total Then
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    ElseIf EX21 > 0 Then
                                        .Item("EX21").Total = EX21
                                        .Item("21").Exento = EX21
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    ElseIf EX21 = 0 Then
                                        .Item("EX21").Total = 0
                                        .Item("21").Exento = 0
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If
                                Else
                                    ' Without annual data the premium is exempt up to the cap.
                                    ' Only the above-cap excess is added to PGR1.
                                    If .Item("21").Total > LimiteExento Then
                                        .Item("EX21").Total = LimiteExento
                                        .Item("PGR1").Total += (.Item("21").Total - LimiteExento)
                                        .Item("21").Exento = LimiteExento
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If
                                End If
                            End If
                            ' This runs even when the anniversary check failed. In that case it
                            ' adds whatever EX21.Total already holds from earlier work.
                            .Item("EXEN").Total += .Item("EX21").Total
                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured vacation premium: a day count priced at the worker's premium percentage, or a
    ''' direct amount, followed by the capped exemption split. EX21 is then added into EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        With mCONCEPTOS
                            Dim ConceptoAnual As CLS_CONCEPTO
                            Dim LimiteExento As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                            ' When 21 is not captured, 21.Total keeps its prior value, and the
                            ' exemption split below still runs on it.
                            If .Item("21").Capturado Then
                                If .Item("21").Cap1 <> 0 Then
                                    ' The worker's f_pvaca percentage is copied into Cap2 before
                                    ' pricing, so it overwrites any captured Cap2.
                                    .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                    .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                                Else
                                    ' With Cap1 zero, Cap3 is taken as the amount. Cap2 is not
                                    ' used here as an amount.
                                    .Item("21").Total = .Item("21").Cap3
                                End If
                            End If

                            '<<CALCULO DE IMPUESTO
                            If Not mCONCEPTOSANUALES Is Nothing Then
                                Dim EX21 As Double
                                ConceptoAnual = mCONCEPTOSANUALES("EX21")
                                If mPERIODO.IsAnioInicio Then
                                    EX21 = LimiteExento
                                Else
                                    ' Unlike the other variants there is no text-equality
                                    ' shortcut: the remainder is the cap minus the annual
                                    ' accumulation, clamped at zero on the next line.
                                    EX21 = LimiteExento - ConceptoAnual.AcumuladoAnual
                                End If

                                If EX21 < 0 Then EX21 = 0
                                If EX21 > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                ElseIf EX21 > 0 Then
                                    .Item("EX21").Total = EX21
                                    .Item("21").Exento = EX21
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = 0
                                    .Item("21").Exento = 0
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            Else
                                ' Without annual data, only the below-cap branch changes PGR1, by
                                ' the premium minus the cap.
                                If LimiteExento > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("PGR1").Total += (.Item("21").Total - LimiteExento)
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = LimiteExento
                                    .Item("21").Exento = LimiteExento
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If
                            ' EXEN gains the EX21 value whichever branch ran.
                            .Item("EXEN").Total += .Item("EX21").Total

                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try

    End Function
    '21A. PRIMA VACACIONAL EJERCICIO ANTERIOR
    Public Function p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR As CLS_TRABAJADORc,
                                       mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Vacation premium from the prior fiscal year (21A): the captured Cap1 is used as is, and
        ' the whole amount is taxable.
        Try

            With mCONCEPTOS

                ' When 21A is not captured, its Total keeps its prior value and is still added to
                ' PGR1.
                If .Item("21A").Capturado Then
                    .Item("21A").Total = .Item("21A").Cap1
                End If

                .Item("PGR1").Total += .Item("21A").Total
                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Productivity bonus (22): the first nonzero of Cap1, Cap2 or Cap3 is taken, without checking
    ''' Capturado. When all three are zero, Total is left unchanged.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc,
                                       mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            With mCONCEPTOS

                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If

                ' Fully taxable. The amount always goes into PGR1.
                .Item("PGR1").Total += .Item("22").Total
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try

    End Function

    '23. GRATIFICACION 10 DE MAYO
    Public Function p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR As CLS_TRABAJADORc,
                                       mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                ' The captured Cap1 is the amount. When 23 is not captured, Total keeps its prior
                ' value, which is still added to PGR1 and taxed in full.
                If .Item("23").Capturado Then
                    .Item("23").Total = .Item("23").Cap1
                End If

                .Item("PGR1").Total += .Item("23").Total
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try

    End Function

#End Region
#Region "Deducciones"

    ''' <summary>
    ''' Deduction for an overpayment (24): the captured Cap1 is stored as a negative Total. It is
    ''' not added to PGR1.
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR As CLS_TRABAJADORc,
                                       mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("24").Capturado Then
                    ' The sign is flipped, so a capture of 100 becomes a Total of −100. When 24 is
                    ' not captured, Total keeps its prior value.
                    .Item("24").Total = .Item("24").Cap1 * -1
                End If
                ' Exento is 0, so Gravado equals the negative Total.
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try

    End Function

#End Region
#Region "Neutros"

    '25. INCENTIVO
    Public Function p_25_INCENTIVO_(mTRABAJADOR As CLS_TRABAJADORc,
                                       mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                ' Incentive (25): the first nonzero of Cap1, Cap2 or Cap3 is taken, without
                ' checking Capturado. When all three are zero, Total is left unchanged.
                If .Item("25").Cap1 <> 0 Then
                    .Item("25").Total = .Item("25").Cap1
                ElseIf .Item("25").Cap2 <> 0 Then
                    .Item("25").Total = .Item("25").Cap2
                ElseIf .Item("25").Cap3 <> 0 Then
                    .Item("25").Total = .Item("25").Cap3
                End If

                ' The incentive is added to PGR1 and taxed in full.
                .Item("PGR1").Total += .Item("25").Total
                .Item("25").Exento = 0
                .Item("25").Gravado = .Item("25").Total - .Item("25").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "Coorporativos"

    ''' <summary>
    ''' Rent allowance (27): a monthly captured amount prorated over the days that count toward it
    ''' in the period. The result is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(mTRABAJADOR As CLS_TRABAJADORc,
                                       mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        ' Day count of the month that holds the period start. It is the divisor
                        ' only in the last pricing branch below.
                        Dim Dias_Mes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        ' Counted days are DVIG, DVAC, SEPD and DPEND, minus DIASF, DIASP and
                        ' DIASS. Those concepts must already be computed in this run.
                        Dim Dias_Renta = (.Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total)
                        Dias_Renta -= (.Item("DIASF").Total + .Item("DIASP").Total + .Item("DIASS").Total)

                        ' The divisor depends on the worker: 30 for company key "008", 15 when the
                        ' factor category is "C", otherwise the month's length. For example, 6000
                        ' / 31 × 15 ≈ 2903.23.
                        If .Item("27").Capturado Then
                            ' When 27 is not captured, its Total keeps its prior value and is
                            ' still added to PGR1.
                            If mTRABAJADOR.ClaveCompania.Trim = "008" Then
                                .Item("27").Total = .Item("27").Cap1 / 30 * Dias_Renta
                            Else
                                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                    .Item("27").Total = .Item("27").Cap1 / 15 * Dias_Renta
                                Else
                                    .Item("27").Total = .Item("27").Cap1 / Dias_Mes * Dias_Renta
                                End If
                            End If
                        End If

                        .Item("PGR1").Total += .Item("27").Total
                        .Item("27").Exento = 0
                        .Item("27").Gravado = .Item("27").Total - .Item("27").Exento

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try

    End Function

#End Region

End Class
