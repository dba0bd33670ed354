' Computes payroll perception concepts 20 through 27 for one worker and period. It reads captured
' inputs (Capturado, Cap1 to Cap3) and other concepts' totals from the shared mCONCEPTOS
' collection, and writes each concept's Total, Exento and Gravado back into it. Most methods also
' add their amount to the running PGR1 accumulator, and the three premium 21 variants add their
' exempt part EX21 to EXEN, so each method should run once per calculation. Order matters:
' p_20A_VacacionesProporcionNom marks concept 21 as captured with its factor, and the proportional
' premium reads the totals of 20 and 20A. The variants share one rule that caps the exempt part at
' 15 daily UMA or minimum wages, less the year's accumulated EX21 when a yearly collection is
' given. Each method catches its own exceptions and shows them in a message box, leaving earlier
' writes in place, and none returns a value.
Imports LORVAVEX.ESPIRIT.CALCULO

Partial Public Class CLS_RENVOTIX
    Implements I_FORMULARIO

    '20 VACACIONES
    Public Function p_20_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Vacation pay. A captured day count in Cap1 is priced at the daily wage, or else a
        ' captured Cap2 amount is used as is. Without a capture, the DVAC day total drives the
        ' amount.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .item("20").Capturado = True Then
                        If .item("20").Cap1 <> 0 Then
                            ' Example: Cap1 = 6 days at SueldoDiario 400 gives Total 2400.
                            .item("20").Total = .item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            ' Copies the captured days into DVAC so that concepts reading DVAC see
                            ' the same day count.
                            .item("DVAC").Cap1 = .item("20").Cap1
                        Else
                            .item("20").Total = .item("20").Cap2
                        End If
                    Else
                        ' When DVAC is zero or negative, Total keeps whatever value it already
                        ' held, and that value still reaches PGR1 below.
                        If .item("DVAC").Total > 0 Then
                            .item("20").Total = mTRABAJADOR.SueldoDiario * .item("DVAC").Total
                            ' Stores the day count in Cap1 so that this branch leaves the same
                            ' trace as a captured entry.
                            .item("20").Cap1 = .item("DVAC").Total
                        End If
                    End If
                    .item("PGR1").Total += .item("20").Total
                    ' Exento is forced to zero, so Gravado always equals Total for this concept.
                    .item("20").Exento = 0
                    .item("20").Gravado = .item("20").Total - .item("20").Exento

                End With
            End With

        Catch ex As Exception
            ' The exception is shown to the user and swallowed. Values already written to the
            ' collection stay as they are, and the caller is not told.
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    '20A VACACIONES PROPORCIONAL
    Public Function p_20A_VacacionesProporcionNom(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Proportional vacation. It looks up the yearly vacation days for the worker type and
        ' seniority, turns them into a per-day factor, and prices the paid days with it. It also
        ' seeds concept 21 with the same factor.
        Try
            Dim mDataRowVac() As DataRow
            Dim mValVac, mComDaysVac As Double
            Dim mValVac_ As Integer
            Dim mAntiguedad As Integer
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim mDays As Integer
                        ' Days in the calendar month of the period start; a value of 31 is one of
                        ' the conditions for the extra day below.
                        mDays = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))

                        Dim s_32 As Integer = 0
                        ' One extra day (s_32) is paid only when all of these hold: a 31-day
                        ' month, the month-end period, a category starting with Q, a worker type
                        ' starting with C, and the global PagoConfianza flag on. All five tests
                        ' are evaluated, since And does not short-circuit.
                        If mDays = 31 And
                           Mid(.Categoria, 1, 1) = "Q" And
                           .IsMesFin = True And
                           Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And
                           gPARAMS02.PagoConfianza = True Then
                            s_32 = 1
                        End If

                        ' Completed years of service plus one. A hire in December and a
                        ' period end the next January give 0 + 1 = 1.
                        mAntiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        ' Single quotes in the worker type are doubled so that it stays one
                        ' literal inside the DataTable filter. Seniority is compared as text, and
                        ' only the first matching row is used.
                        mDataRowVac = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mAntiguedad & "'")
                        mValVac = 0
                        ' When no row matches, the factor stays 0 and 20A ends at 0, but concept
                        ' 21 is still marked as captured below.
                        If mDataRowVac.Length > 0 Then
                            mValVac_ = mDataRowVac(0).Item("dias_vacaciones")
                            mComDaysVac = mDataRowVac(0).Item("porcentaje_prima")
                            ' dias_vacaciones is read into an Integer before dividing by 365, so
                            ' the factor is whole yearly days per calendar day; 12 days give 12 /
                            ' 365 ≈ 0.0329.
                            mValVac = mValVac_ / 365
                        End If
                        mCONCEPTOS.item("21").Cap1 = mValVac ' Factor
                        ' Marking 21 as captured with this factor makes p_21_PRIMA_VACACIONAL_
                        ' take its captured branch afterwards and price Cap1 as days. Running this
                        ' method before or after the premium therefore changes the premium.
                        mCONCEPTOS.item("21").Capturado = True
                        mCONCEPTOS.item("20A").Cap1 = mValVac ' Factor
                        ' Example: factor 0.0329, DNOM 15, DPEND 0, s_32 0 and SueldoDiario 500
                        ' give 0.0329 × 15 × 500 ≈ 246.58. Unlike concept 20, this amount is not
                        ' added to PGR1.
                        mCONCEPTOS.item("20A").Total = mValVac * (mCONCEPTOS.item("DNOM").Total + mCONCEPTOS.item("DPEND").Total + s_32) * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS.item("20A").Exento = 0
                        mCONCEPTOS.item("20A").Gravado = mCONCEPTOS.item("20A").Total
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function


    '21 PRIMA VACACIONAL
    Public Function p_21_PRIMA_VACACIONAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Premium 21 dispatcher. A captured entry is priced and split here directly. Otherwise the
        ' work goes to the aniversario, proportional or captured variant, chosen by company key
        ' and the global TipoPrimaVacacional.
        Try
            Dim s_22 As Double
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' s_22 is the exemption cap: 15 times the daily UMA when the concept is
                        ' flagged Exento_UMA, else 15 times the daily minimum wage. With a daily
                        ' UMA of 100 the cap is 1500, and every variant recomputes it the same
                        ' way.
                        s_22 = IIf(mCONCEPTOS.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                        If mCONCEPTOS.Item("21").Capturado = True Then
                            If mCONCEPTOS.Item("21").Cap1 <> 0 Then
                                ' Cap1 days × daily wage × the worker's premium percent; 6 days at
                                ' 400 with f_pvaca 25 give 600.
                                mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                            ElseIf mCONCEPTOS.Item("21").Cap2 <> 0 Then
                                mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap2
                            Else
                                mCONCEPTOS.Item("21").Total = 0
                            End If
                            ' When Total is zero or negative, EX21 stays 0 and Exento and Gravado
                            ' keep their previous values. This captured path never adds EX21 to
                            ' EXEN.
                            mCONCEPTOS.Item("EX21").Total = 0
                            If mCONCEPTOS.Item("21").Total > 0 AndAlso mCONCEPTOS.Item("21").Total <> 0 Then
                                ' If the cap exceeds the premium, all of it is exempt: cap 1500
                                ' and Total 600 give Exento 600 and Gravado 0.
                                If s_22 > mCONCEPTOS.Item("21").Total Then
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("21").Total - s_22
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    ' Otherwise only the cap is exempt: Total 2000 against cap
                                    ' 1500 gives Exento 1500 and Gravado 500.
                                    mCONCEPTOS.Item("EX21").Total = s_22
                                    mCONCEPTOS.Item("21").Exento = s_22
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                End If
                            End If
                        Else
                            ' For company 003 only category C is routed, to the aniversario
                            ' variant; other categories of that company get nothing from this
                            ' path.
                            If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            End If
                            If mTRABAJADOR.ClaveCompania.Trim <> "003" Then
                                ' For every other company, P, A and C pick the proportional,
                                ' aniversario and captured variants. Any other value computes
                                ' nothing.
                                If gPARAMS02.TipoPrimaVacacional = "P" Then
                                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                End If
                            End If
                        End If


                    End With
                End With
            End With

        Catch ex As Exception
            ' Exceptions inside a called variant are caught by that variant's own handler, so this
            ' one sees only failures of the dispatcher's own steps.
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    '21 PRIMA VACACIONAL
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Proportional premium, derived from the vacation amounts already in concepts 20 and 20A,
        ' so p_20 and p_20A must have run first in the same calculation. The exempt part is
        ' limited by what remains of the yearly cap, and EX21 is then added to EXEN.
        Try
            Dim mConcepto As CLS_CONCEPTO
            Dim mGravadoExe As Double
            Dim s_22 As Double
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        s_22 = IIf(mCONCEPTOS.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                        ' Capture priority is Cap1 days, then a Cap2 fixed amount, then Cap3 as a
                        ' percent of the 20 plus 20A vacation amounts.
                        If mCONCEPTOS.Item("21").Capturado = True Then
                            If mCONCEPTOS.Item("21").Cap1 <> 0 Then
                                mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                            ElseIf mCONCEPTOS.Item("21").Cap2 <> 0 Then
                                mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap2
                            ElseIf mCONCEPTOS.Item("21").Cap3 <> 0 Then
                                ' Example: 20 and 20A totalling 3000 with Cap3 = 25 give 750.
                                mCONCEPTOS.Item("21").Total = (mCONCEPTOS.Item("20").Total + mCONCEPTOS.Item("20A").Total) * (mCONCEPTOS.Item("21").Cap3 / 100)
                            Else
                                mCONCEPTOS.Item("21").Total = 0
                            End If
                        Else
                            '' CALCULO
                            mCONCEPTOS.Item("21").Total = (mCONCEPTOS.Item("20").Total + mCONCEPTOS.Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                            ' With 20 at 3000, 20A at 246.58 and f_pvaca 25, the calculation above
                            ' gives Total (3000 + 246.58) × 0.25 ≈ 811.65. Cap1 then receives the
                            ' sum of the Cap1 values of both concepts.
                            mCONCEPTOS.Item("21").Cap1 = mCONCEPTOS.Item("20").Cap1 + mCONCEPTOS.Item("20A").Cap1
                        End If
                        '************************************************
                        If Not mCONCEPTOSANUALES Is Nothing Then
                            ' With a yearly collection, the remaining exemption is the cap minus
                            ' the EX21 amount accumulated so far this year.
                            mConcepto = mCONCEPTOSANUALES.Item("EX21")
                            ' In the first period of the year the full cap is available, whatever
                            ' the accumulated value.
                            If mPERIODO.IsAnioInicio = True Then
                                mGravadoExe = s_22
                            Else
                                ' The two values are compared by their string form; when they
                                ' match, the cap is used up and nothing remains exempt.
                                If s_22.ToString = mConcepto.AcumuladoAnual.ToString Then
                                    mGravadoExe = 0
                                Else
                                    mGravadoExe = s_22 - mConcepto.AcumuladoAnual
                                End If
                            End If
                            ' Floored at 0, so an accumulated amount above the cap never produces
                            ' a negative exemption.
                            If mGravadoExe < 0 Then
                                mGravadoExe = 0
                            End If


                            ' Example: cap 1500 with 1000 already accumulated leaves 500, so Total
                            ' 811.65 gives Exento 500 and Gravado 311.65, while a Total of 400
                            ' would be fully exempt.
                            If mGravadoExe > mCONCEPTOS.Item("21").Total Then
                                mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                            ElseIf mGravadoExe > 0 Then
                                mCONCEPTOS.Item("EX21").Total = mGravadoExe
                                mCONCEPTOS.Item("21").Exento = mGravadoExe
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                            Else
                                mCONCEPTOS.Item("EX21").Total = 0
                                mCONCEPTOS.Item("21").Exento = 0
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                            End If
                        Else
                            ' Without a yearly collection, the full cap applies to this period
                            ' alone, using the same split the dispatcher applies to captured
                            ' entries.
                            If s_22 > mCONCEPTOS.Item("21").Total And mCONCEPTOS.Item("21").Total > 0 Then
                                mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("21").Total - s_22
                                mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                            Else
                                mCONCEPTOS.Item("EX21").Total = s_22
                                mCONCEPTOS.Item("21").Exento = s_22
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                            End If
                        End If
                        '*************************************************
                        mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX21").Total
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    '21 PRIMA VACACIONAL
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Anniversary premium. It pays the full yearly premium once, in the period whose window
        ' contains the hire anniversary for year Ejercicio, then applies the same yearly cap split
        ' as the proportional variant.
        Try
            Dim mConcepto As CLS_CONCEPTO
            Dim f_vaca As Integer = 0
            Dim f_pvaca As Integer = 0

            Dim mGravadoExe As Double
            Dim s_22 As Double
            Dim FechaIngreso As Date

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' Company 003 with category S is handed entirely to the proportional
                        ' variant, which does its own EXEN update.
                        If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor = "S" Then
                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        Else
                            s_22 = IIf(mCONCEPTOS.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            Dim mFechaInPrima As String
                            ' A hire date equal to Date.MinValue counts as unset, and FechaAlta is
                            ' used instead.
                            FechaIngreso = IIf(mTRABAJADOR.FechaIngreso = Date.MinValue, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)

                            ' A 29 February hire is moved to 28 February when the period's year is
                            ' not leap, so the anniversary date built below exists.
                            If Not .IsBisiesto And FechaIngreso.Day.ToString = "29" And FechaIngreso.Month.ToString = "2" Then
                                FechaIngreso = FechaIngreso.AddDays(-1)
                            End If

                            ' The anniversary is built as day/month/Ejercicio text and later
                            ' parsed by CDate with the current culture, so it relies on a
                            ' day-first date format. A hire on 10 March with Ejercicio 2020 gives
                            ' 10/3/2020.
                            mFechaInPrima = FechaIngreso.Day.ToString & "/" & FechaIngreso.Month.ToString & "/" & .Ejercicio.ToString.Trim

                            Dim mFechaAniversarioInicio As Date
                            Dim mFechaAniversarioFin As Date
                            Dim mCumpleAniversario As Boolean = False
                            ' PA uses the period's own dates as the window and always allows
                            ' payment.
                            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                                mFechaAniversarioInicio = .FechaInicial
                                mFechaAniversarioFin = .FechaFinal
                                mCumpleAniversario = True
                            End If
                            ' IM and FM use the whole month MesAcumula of Ejercicio, ending on day
                            ' Dias_Mes. They allow payment only in that month's first period (IM)
                            ' or last period (FM). With any other frequency mCumpleAniversario
                            ' stays False and nothing is priced.
                            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                                mFechaAniversarioInicio = CDate("1/" & .MesAcumula & "/" & .Ejercicio)
                                mFechaAniversarioFin = CDate(.Dias_Mes & "/" & .MesAcumula & "/" & .Ejercicio)
                                If .IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then mCumpleAniversario = True
                                If .IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then mCumpleAniversario = True
                            End If
                            f_vaca = mTRABAJADOR.f_vaca
                            f_pvaca = mTRABAJADOR.f_pvaca

                            ' Payment needs a hire date before the window start and an anniversary
                            ' inside the window. Example: hired 10/3/2015, IM, MesAcumula 3,
                            ' Ejercicio 2020, first March period; the window 1/3/2020 to 31/3/2020
                            ' holds 10/3/2020, so the premium is paid, while a hire inside that
                            ' same window is excluded.
                            If mCumpleAniversario = True And FechaIngreso < mFechaAniversarioInicio And
                               mFechaAniversarioInicio <= CDate(mFechaInPrima) And
                               mFechaAniversarioFin >= CDate(mFechaInPrima) Then

                                'SI CUMPLE AÑOS HOY O ya cumplio.
                                Dim valor_antiguedad As Double = Convert.ToDouble(Decimal.Truncate(DateDiff(DateInterval.Day, FechaIngreso, .FechaInicial.AddMonths(-2)) / 365))

                                ' Full-year premium: the worker's vacation days × daily wage ×
                                ' premium percent, for example 12 × 500 × 25 / 100 = 1500. Both
                                ' worker values pass through the Integer locals first.
                                mCONCEPTOS.Item("21").Total = f_vaca * mTRABAJADOR.SueldoDiario * (f_pvaca / 100)
                                mCONCEPTOS.Item("21").Cap1 = f_vaca ''Aqui se setea el factor para consulta 

                                If mTRABAJADOR.ClaveCompania.Trim = "009" Then
                                    ' For company 009, Cap3 keeps the premium per calendar day
                                    ' (3650 / 365 = 10), and Total becomes that amount times
                                    ' mDiasPrima.
                                    mCONCEPTOS.Item("21").Cap3 = mCONCEPTOS.Item("21").Total / 365
                                    Dim mDiasPrima As Integer = DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(mFechaInPrima)) And (mPERIODO.FechaFinal >= CDate(mFechaInPrima))
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap3 * mDiasPrima
                                End If
                                ' This exemption split mirrors the proportional variant. When the
                                ' anniversary test fails, none of it runs, and only the EX21 total
                                ' already present is added to EXEN.
                                If Not mCONCEPTOSANUALES Is Nothing Then
                                    mConcepto = mCONCEPTOSANUALES.Item("EX21")

                                    If mPERIODO.IsAnioInicio = True Then
                                        mGravadoExe = s_22
                                    Else
                                        If s_22.ToString.Trim = mConcepto.AcumuladoAnual.ToString.Trim Then
                                            mGravadoExe = 0
                                        Else
                                            mGravadoExe = s_22 - mConcepto.AcumuladoAnual
                                        End If
                                    End If
                                    If mGravadoExe < 0 Then
                                        mGravadoExe = 0
                                    End If

                                    If mGravadoExe > mCONCEPTOS.Item("21").Total Then
                                        mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    ElseIf mGravadoExe > 0 Then
                                        mCONCEPTOS.Item("EX21").Total = mGravadoExe
                                        mCONCEPTOS.Item("21").Exento = mGravadoExe
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    ElseIf mGravadoExe = 0 Then
                                        mCONCEPTOS.Item("EX21").Total = 0
                                        mCONCEPTOS.Item("21").Exento = 0
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    End If
                                Else
                                    If s_22 > mCONCEPTOS.Item("21").Total And mCONCEPTOS.Item("21").Total > 0 Then
                                        mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("21").Total - s_22
                                        mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    Else
                                        mCONCEPTOS.Item("EX21").Total = s_22
                                        mCONCEPTOS.Item("21").Exento = s_22
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    End If
                                End If
                            End If
                            '*************************************************
                            mCONCEPTOS.item("EXEN").Total += mCONCEPTOS.item("EX21").Total
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    '21 PRIMA VACACIONAL
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Captured premium. Only entries flagged Capturado are priced; otherwise Total is kept as
        ' it is. The yearly cap split is then applied and EX21 added to EXEN.
        Try
            Dim mConcepto As CLS_CONCEPTO
            Dim s_22 As Double
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO

                        s_22 = IIf(mCONCEPTOS.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                        If mCONCEPTOS.Item("21").Capturado = True Then
                            If mCONCEPTOS.Item("21").Cap1 <> 0 Then
                                ' Cap2 is overwritten with the worker's premium percent, so any
                                ' value captured there is replaced before the Cap1 days are
                                ' priced.
                                mCONCEPTOS.Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mCONCEPTOS.Item("21").Cap2 / 100)
                            Else
                                ' Without days, Cap3 is taken as the premium amount, and Cap2
                                ' plays no part.
                                mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap3
                            End If
                        End If


                        Dim mGravadoExe As Double
                        If Not mCONCEPTOSANUALES Is Nothing Then
                            mConcepto = mCONCEPTOSANUALES.Item("EX21")

                            If mPERIODO.IsAnioInicio = True Then
                                mGravadoExe = s_22
                            Else
                                ' There is no string-equality test here; when the cap is
                                ' exhausted, the plain difference and the floor below give the
                                ' same 0.
                                mGravadoExe = s_22 - mConcepto.AcumuladoAnual
                            End If
                            If mGravadoExe < 0 Then
                                mGravadoExe = 0
                            End If

                            If mGravadoExe > mCONCEPTOS.Item("21").Total Then
                                mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                            ElseIf mGravadoExe > 0 Then
                                mCONCEPTOS.Item("EX21").Total = mGravadoExe
                                mCONCEPTOS.Item("21").Exento = mGravadoExe
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                            Else
                                mCONCEPTOS.Item("EX21").Total = 0
                                mCONCEPTOS.Item("21").Exento = 0
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                            End If
                        Else
                            If s_22 > mCONCEPTOS.Item("21").Total And mCONCEPTOS.Item("21").Total > 0 Then
                                mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("21").Total - s_22
                                mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                            Else
                                mCONCEPTOS.Item("EX21").Total = s_22
                                mCONCEPTOS.Item("21").Exento = s_22
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                            End If
                        End If
                        '*************************************************
                        mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX21").Total
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    '21A
    Public Function p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' A captured amount in Cap1 becomes Total. An uncaptured concept keeps its existing Total,
        ' which is still added to PGR1 and is fully taxable.
        Try
            With mCONCEPTOS

                If .item("21A").Capturado = True Then
                    .item("21A").Total = .item("21A").Cap1
                End If
                .item("PGR1").Total += .item("21A").Total
                .item("21A").Exento = 0
                .item("21A").Gravado = .item("21A").Total - .item("21A").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function

    ' 22 PREMIOS DE PRODUCTIVIDAD
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The first nonzero of Cap1, Cap2 and Cap3 wins, whether or not the concept is
                ' flagged Capturado. With all three at zero, the previous Total is kept and is
                ' still added to PGR1.
                If .item("22").Cap1 <> 0 Then
                    .item("22").Total = .item("22").Cap1
                ElseIf .item("22").Cap2 <> 0 Then
                    .item("22").Total = .item("22").Cap2
                ElseIf .item("22").Cap3 <> 0 Then
                    .item("22").Total = .item("22").Cap3
                End If
                .item("PGR1").Total += .item("22").Total
                .item("22").Exento = 0
                .item("22").Gravado = .item("22").Total - .item("22").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    ' 23 GRATIFICACION_10_MAYO
    Public Function p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same rule as 21A: only a captured Cap1 replaces Total, and the whole amount is
                ' taxable.
                If .item("23").Capturado = True Then
                    .item("23").Total = .item("23").Cap1
                End If
                .item("PGR1").Total += .item("23").Total
                .item("23").Exento = 0
                .item("23").Gravado = .item("23").Total - .item("23").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try
    End Function

    ' 24 DESCUENTO_PAGO_EN_EXCESO
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .item("24").Capturado = True Then
                    ' Negated so that the overpayment reduces pay: Cap1 250 becomes −250. It is
                    ' not added to PGR1, and Gravado carries the same negative amount.
                    .item("24").Total = .item("24").Cap1 * -1
                End If
                .item("24").Exento = 0
                .item("24").Gravado = .item("24").Total - .item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function

    ' 25 INCENTIVO
    Public Function p_25_INCENTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same precedence as concept 22: the first nonzero capture field sets Total.
                If .item("25").Cap1 <> 0 Then
                    .item("25").Total = .item("25").Cap1
                ElseIf .item("25").Cap2 <> 0 Then
                    .item("25").Total = .item("25").Cap2
                ElseIf .item("25").Cap3 <> 0 Then
                    .item("25").Total = .item("25").Cap3
                End If
                .item("PGR1").Total += .item("25").Total
                .item("25").Exento = 0
                .item("25").Gravado = .item("25").Total - .item("25").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function

    ' 27 AYUDA PARA RENTA - SUBSIDIO
    Public Function p_27_AYUDA_RENTA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        Dim mDays As Integer
                        Dim mFactor As Double
                        ' Days in the calendar month of the period start, used as the divisor for
                        ' the default case below.
                        mDays = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        ' Payable days: DVIG, DVAC, SEPD and DPEND added, minus DIASF, DIASP and
                        ' DIASS; 15 + 0 + 0 + 0 − 2 gives 13.
                        mFactor = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total + _
                        mCONCEPTOS.Item("DPEND").Total
                        mFactor = mFactor - (mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASP").Total + mCONCEPTOS.Item("DIASS").Total)
                        If mCONCEPTOS.item("27").Capturado = True Then
                            ' Cap1 is a monthly amount prorated to mFactor days. Company 008
                            ' divides by 30, category C by 15, and everyone else by the month's
                            ' days. With Cap1 3000 and 13 days that is 1300, 2600, or about
                            ' 1258.06 in a 31-day month.
                            If mTRABAJADOR.ClaveCompania.Trim = "008" Then
                                mCONCEPTOS.item("27").Total = mCONCEPTOS.item("27").Cap1 / 30 * mFactor
                            Else
                                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                    mCONCEPTOS.item("27").Total = mCONCEPTOS.item("27").Cap1 / 15 * mFactor
                                Else
                                    mCONCEPTOS.item("27").Total = mCONCEPTOS.item("27").Cap1 / mDays * mFactor
                                End If
                            End If
                        End If
                        ' An uncaptured concept keeps its previous Total, which still goes into
                        ' PGR1.
                        mCONCEPTOS.item("PGR1").Total += mCONCEPTOS.item("27").Total
                        mCONCEPTOS.item("27").Exento = 0
                        mCONCEPTOS.item("27").Gravado = mCONCEPTOS.item("27").Total - mCONCEPTOS.item("27").Exento
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function

End Class
