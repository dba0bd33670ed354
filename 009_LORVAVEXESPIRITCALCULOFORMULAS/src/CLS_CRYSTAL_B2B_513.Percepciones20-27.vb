' Computes payroll perception concepts 20 to 27 for one worker: vacation pay, proportional
' vacation, vacation premium, prior-year premium, productivity prize, a gratification, an
' overpayment discount, an incentive and rent aid. Each method reads captured inputs (Capturado,
' Cap1, Cap2, Cap3) plus worker, period and gPARAMS02 data, then writes Total, Exento and Gravado
' back onto items of the shared concept collection, adding taxable amounts to PGR1 and exempt
' premium amounts to EXEN. p_21_PRIMA_VACACIONAL_ is a dispatcher that routes to a proportional,
' anniversary or captured variant by company key and gPARAMS02.TipoPrimaVacacional. Call order
' matters: 20A sets concept 21's Cap1 and marks it captured, and the proportional premium reads
' the totals of 20 and 20A. Errors are caught per method and shown in a message box, so concepts
' may be left partly written.
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_CRYSTAL_B2B_513 : Implements I_FORMULARIO

    ''' <summary>
    ''' Vacation pay. When captured, Cap1 days times SueldoDiario wins, else Cap2 is taken as a
    ''' fixed amount. When not captured, the DVAC day total is used instead. Example: Cap1 = 6 and
    ''' SueldoDiario = 500 give Total 3000, which is also added to PGR1. Like the other methods
    ''' here, it has no Return, so it yields Nothing and reports results only through the concept
    ''' collection.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20").Capturado = True Then
                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            ' Mirrors the captured days into DVAC so that concept reflects the
                            ' same day count.
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    Else
                        ' If DVAC is zero or below, Total keeps whatever value it already had, and
                        ' that value is still added to PGR1 below.
                        If .Item("DVAC").Total > 0 Then
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                            .Item("20").Cap1 = .Item("DVAC").Total
                        End If
                    End If

                    ' PGR1 accumulates, so running this method twice in one calculation counts the
                    ' amount twice.
                    .Item("PGR1").Total += .Item("20").Total
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Proportional vacation pay. Looks up the yearly vacation days for the worker type and
    ''' seniority year, turns them into a fraction of a year, and applies it to the payroll days
    ''' times the daily wage. The same fraction is written to concept 21's Cap1, and 21 is marked
    ''' captured, so a later p_21 call takes its captured branch.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Day count of the month in which the period starts. It is used only to test for
                ' 31-day months.
                Dim lDiasMes As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                Dim lCompensaSab As Integer = 0
                ' Adds one compensation day only when all of these hold: a 31-day month, a period
                ' category starting with Q, the last period of the month, a worker type starting
                ' with C, and PagoConfianza enabled.
                If lDiasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" Then
                    If gPARAMS02.PagoConfianza = True Then
                        lCompensaSab = 1
                    End If
                End If
                ' Completed years plus one, the service year in progress. A December hire paid in
                ' the following January gets 0 + 1 = 1, matched against the antiguedad values
                ' stored in dbTIPOSINTEGRACION.
                Dim lAnios As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                ' Single quotes in the worker type are doubled so the filter expression stays
                ' valid. Seniority is compared as a quoted literal. With no matching row, lPorc
                ' stays 0 and both 20A and 21.Cap1 end up 0.
                Dim lRows() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & lAnios & "'")
                Dim lPorc As Double = 0
                If lRows.Length > 0 Then
                    Dim lDiasVacaciones As Integer = lRows(0)("dias_vacaciones")
                    Dim lPorcentajePrima As Double = lRows(0)("porcentaje_prima")
                    ' VB's / is floating division, so 12 days gives 12 / 365 ≈ 0.03288 rather than
                    ' 0.
                    lPorc = lDiasVacaciones / 365
                End If
                .Item("21").Cap1 = lPorc
                .Item("21").Capturado = True
                .Item("20A").Cap1 = lPorc
                ' Example: fraction 0.03288, DNOM 15, DPEND 0, no compensation day, wage 500 gives
                ' 0.03288 × 15 × 500 ≈ 246.58.
                .Item("20A").Total = lPorc * (.Item("DNOM").Total + .Item("DPEND").Total + lCompensaSab) * mTRABAJADOR.SueldoDiario
                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total


            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation premium entry point. A captured concept is valued and split into exempt and taxable
    ''' parts here. Otherwise the work is delegated to one of the variant methods.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The exemption limit is 15 times the daily UMA when the concept is flagged
                ' Exento_UMA, else 15 times SalarioMinimoDf. Example: a daily UMA of 100 gives
                ' 1500.
                Dim LimiteExento As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                If .Item("21").Capturado = True Then
                    If .Item("21").Cap1 <> 0 Then
                        ' Cap1 is a day count and f_pvaca a percentage. Example: 6 days × 500 × 25
                        ' / 100 = 750.
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    Else
                        .Item("21").Total = 0
                    End If

                    ' EX21 is reset first, so a zero total leaves no exempt amount. In that case
                    ' Exento and Gravado of 21 are left untouched.
                    .Item("EX21").Total = 0
                    If .Item("21").Total <> 0 Then
                        If LimiteExento > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("PGR1").Total += (.Item("21").Total - LimiteExento)
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            ' The total reaches the limit, so only the limit is exempt. Example:
                            ' total 2000 and limit 1500 give Exento 1500 and Gravado 500. This
                            ' branch does not consult the year's accumulated exemption.
                            .Item("EX21").Total = LimiteExento
                            .Item("21").Exento = LimiteExento
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If

                Else
                    ' Company key 003 reaches the anniversary variant only for CategoriaFactor C.
                    ' Other 003 workers get nothing computed in this branch.
                    If mTRABAJADOR.ClaveCompania.Trim() = "003" And mTRABAJADOR.CategoriaFactor.Trim() = "C" Then
                        Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    End If

                    If mTRABAJADOR.ClaveCompania.Trim() <> "003" Then
                        ' Any TipoPrimaVacacional other than P, A or C leaves concept 21 as it
                        ' was.
                        If gPARAMS02.TipoPrimaVacacional = "P" Then
                            Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                            Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                            Call p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional premium. It is a percentage of this period's vacation pay (20 plus 20A), or a
    ''' captured value. The exemption is limited by what remains of the yearly limit when annual
    ''' concepts are supplied.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim lCON As CLS_CONCEPTO

                Dim EXENTOSMG As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                If .Item("21").Capturado = True Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    ElseIf .Item("21").Cap3 <> 0 Then
                        ' Cap3 is a percentage of vacation pay. Example: 20 = 3000, 20A = 246.58,
                        ' Cap3 = 25 gives 3246.58 × 0.25 ≈ 811.65.
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                    Else
                        .Item("21").Total = 0
                    End If
                Else
                    ' Uses the worker's premium percentage, and records the combined vacation days
                    ' of 20 and 20A in Cap1.
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                    .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                End If

                Dim ExentoREAL As Double

                ' With annual concepts, the remaining exemption is the limit minus the EX21
                ' already accumulated this year. In the first period of the year the full limit
                ' applies.
                If mCONCEPTOSANUALES IsNot Nothing Then
                    lCON = mCONCEPTOSANUALES.Item("EX21")
                    If mPERIODO.IsAnioInicio Then
                        ExentoREAL = EXENTOSMG
                    Else
                        ' The values are compared as text: an exact match leaves nothing exempt.
                        ' Any other case takes the plain difference, and a negative result is
                        ' clamped to zero just below.
                        If EXENTOSMG.ToString = lCON.AcumuladoAnual.ToString Then
                            ExentoREAL = 0
                        Else
                            ' Example: limit 1500 and accumulated 1000 leave 500 exempt for this
                            ' period.
                            ExentoREAL = EXENTOSMG - lCON.AcumuladoAnual
                        End If
                    End If
                    If ExentoREAL < 0 Then ExentoREAL = 0

                    ' Three cases: the remaining exemption covers the whole total, covers only
                    ' part of it, or is exhausted. Example: total 811.65 with 500 remaining gives
                    ' Exento 500 and Gravado 311.65.
                    If ExentoREAL > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    ElseIf ExentoREAL > 0 Then
                        .Item("EX21").Total = ExentoREAL
                        .Item("21").Exento = ExentoREAL
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = 0
                        .Item("21").Exento = 0
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                Else
                    ' Without annual data, a total of zero or below falls to the else branch,
                    ' which sets Exento and EX21 to the full limit.
                    If EXENTOSMG > .Item("21").Total And .Item("21").Total > 0 Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("PGR1").Total += (.Item("21").Total - EXENTOSMG)
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = EXENTOSMG
                        .Item("21").Exento = EXENTOSMG
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If
                ' EXEN accumulates whatever EX21 holds after the branches above, including the
                ' full-limit case.
                .Item("EXEN").Total += .Item("EX21").Total

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Anniversary premium. It pays only when the worker's hire-date anniversary in the fiscal year
    ''' falls inside the processing window chosen by Frequencia_PrimaVac. Company 003 workers with
    ''' category S are sent to the proportional variant instead.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim lANTIGUEDAD As Integer = 0
        Dim NROAniosPVACACIONAL As Integer = 0
        Try

            With mCONCEPTOS
                If mTRABAJADOR.ClaveCompania.Trim() = "003" And mTRABAJADOR.CategoriaFactor = "S" Then
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                Else
                    Dim EXENTOSMG As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                    ' A hire date equal to the default Date value (Nothing) falls back to
                    ' FechaAlta.
                    Dim FechaIngreso As Date = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)

                    ' In a non-leap period year, a 29 February hire is moved to 28 February so the
                    ' anniversary text below forms a valid date.
                    If mPERIODO.IsBisiesto = False And FechaIngreso.Day.ToString = "29" And FechaIngreso.Month.ToString = "2" Then
                        FechaIngreso = FechaIngreso.AddDays(-1)
                    End If
                    ' The anniversary is built as day/month/year text. The comparisons below
                    ' convert it to Date using the current culture, so a day-first date format is
                    ' assumed.
                    Dim lfechadelmes As String = FechaIngreso.Day.ToString & "/" & FechaIngreso.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim

                    Dim lFechaIniPeriod As Date
                    Dim lFechaFinPeriod As Date
                    Dim ProcesaPVac As Boolean = False

                    ' PA uses the payroll period itself as the window, and every period is
                    ' processed.
                    If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                        lFechaIniPeriod = mPERIODO.FechaInicial
                        lFechaFinPeriod = mPERIODO.FechaFinal
                        ProcesaPVac = True
                    End If

                    ' IM and FM use the whole accumulation month as the window, processed only in
                    ' its first period (IM) or last period (FM). Any other frequency leaves
                    ' ProcesaPVac False, and no premium is paid.
                    If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        lFechaIniPeriod = "1/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                        lFechaFinPeriod = mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                        If mPERIODO.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                            ProcesaPVac = True
                        End If
                        If mPERIODO.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                            ProcesaPVac = True

                        End If
                    End If
                    ' f_vaca is used as the number of premium days and f_pvaca as the premium
                    ' percentage.
                    lANTIGUEDAD = mTRABAJADOR.f_vaca
                    NROAniosPVACACIONAL = mTRABAJADOR.f_pvaca
                    ' Requires a hire before the window start, which excludes the hire year, and
                    ' an anniversary inside the inclusive window. Example: hired 10 March, PA
                    ' period 1 to 15 March of the fiscal year, so the premium is paid.
                    If ProcesaPVac = True And
                        FechaIngreso < lFechaIniPeriod And
                        lFechaIniPeriod <= lfechadelmes And
                        lFechaFinPeriod >= lfechadelmes Then
                        Dim lANIOS As Double = DateDiff(DateInterval.Day, FechaIngreso, mPERIODO.FechaInicial.AddMonths(-2), Microsoft.VisualBasic.FirstDayOfWeek.Sunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1) / 365
                        Dim lANIOSINT As Double = Decimal.Truncate(lANIOS)


                        ' Example: 12 days × 500 × 25 / 100 = 1500.
                        .Item("21").Total = lANTIGUEDAD * mTRABAJADOR.SueldoDiario * (NROAniosPVACACIONAL / 100)
                        .Item("21").Cap1 = lANTIGUEDAD

                        ' For company key 009, the total is re-expressed as a daily amount in Cap3
                        ' and then scaled by the day count lDiasPV.
                        If mTRABAJADOR.ClaveCompania.Trim() = "009" Then
                            .Item("21").Cap3 = .Item("21").Total / 365
                            Dim lDiasPV As Integer = DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(FechaIngreso.Day.ToString & "/" & FechaIngreso.Month.ToString & "/" & Date.Now.Year)) And (mPERIODO.FechaFinal >= CDate(FechaIngreso.Day.ToString & "/" & FechaIngreso.Month.ToString & "/" & Date.Now.Year))
                            .Item("21").Total = .Item("21").Cap3 * lDiasPV
                        End If

                        Dim ExentoREAL As Double

                        ' Same remaining-exemption logic as the proportional variant, including
                        ' the text comparison against the accumulated EX21.
                        If mCONCEPTOSANUALES IsNot Nothing Then
                            Dim lCON As CLS_CONCEPTO
                            lCON = mCONCEPTOSANUALES.Item("EX21")
                            If mPERIODO.IsAnioInicio Then
                                ExentoREAL = EXENTOSMG
                            Else
                                If EXENTOSMG.ToString.Trim = lCON.AcumuladoAnual.ToString.Trim Then
                                    ExentoREAL = 0
                                Else
                                    ExentoREAL = EXENTOSMG - lCON.AcumuladoAnual
                                End If

                            End If
                            If ExentoREAL < 0 Then ExentoREAL = 0

                            If ExentoREAL > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            ElseIf ExentoREAL > 0 Then
                                .Item("EX21").Total = ExentoREAL
                                .Item("21").Exento = ExentoREAL
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            ElseIf ExentoREAL = 0 Then
                                .Item("EX21").Total = 0
                                .Item("21").Exento = 0
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        Else
                            ' This comparison has no Total > 0 guard, so a zero total takes the
                            ' first branch and leaves Exento at 0.
                            If EXENTOSMG > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("PGR1").Total += (.Item("21").Total - EXENTOSMG)
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = EXENTOSMG
                                .Item("21").Exento = EXENTOSMG
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If
                    End If

                    ' Runs even when no anniversary premium was paid this period, adding whatever
                    ' EX21 currently holds to EXEN.
                    .Item("EXEN").Total += .Item("EX21").Total
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured premium. Only captured inputs set a total: Cap1 days at the worker's percentage,
    ''' otherwise the Cap3 amount. An uncaptured concept keeps its prior Total but still goes
    ''' through the exemption split.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim lCON As CLS_CONCEPTO
                Dim EXENTOSMG As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                If .Item("21").Capturado = True Then
                    If .Item("21").Cap1 <> 0 Then
                        ' Cap2 is overwritten with f_pvaca, so any captured Cap2 value is replaced
                        ' before use.
                        .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                    Else
                        .Item("21").Total = .Item("21").Cap3
                    End If
                End If

                Dim ExentoREAL As Double

                If mCONCEPTOSANUALES IsNot Nothing Then
                    lCON = mCONCEPTOSANUALES.Item("EX21")
                    If mPERIODO.IsAnioInicio Then
                        ExentoREAL = EXENTOSMG
                    Else
                        ' There is no text-equality shortcut here. The difference is clamped to
                        ' zero on the next step.
                        ExentoREAL = EXENTOSMG - lCON.AcumuladoAnual
                    End If

                    If ExentoREAL < 0 Then ExentoREAL = 0

                    If ExentoREAL > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    ElseIf ExentoREAL > 0 Then
                        .Item("EX21").Total = ExentoREAL
                        .Item("21").Exento = ExentoREAL
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = 0
                        .Item("21").Exento = 0
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                Else
                    ' Same no-annual-data split as the proportional variant: a total of zero or
                    ' below receives the full limit as exempt.
                    If EXENTOSMG > .Item("21").Total And .Item("21").Total > 0 Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("PGR1").Total += (.Item("21").Total - EXENTOSMG)
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = EXENTOSMG
                        .Item("21").Exento = EXENTOSMG
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If

                .Item("EXEN").Total += .Item("EX21").Total

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prior-year vacation premium: the captured Cap1 amount, fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_ _
                    (ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("21A").Capturado = True Then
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
    ''' Productivity prize: takes the first non-zero of Cap1, Cap2 and Cap3, without checking
    ''' Capturado. Example: Cap1 0 and Cap2 800 give 800. All zero leaves Total unchanged.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_ _
                    (ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If
                .Item("PGR1").Total += .Item("22").Total
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured gratification amount, fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_ _
                    (ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("23").Capturado = True Then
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

    ''' <summary>
    ''' Overpayment discount: the captured amount is negated, so Cap1 300 becomes -300. It is not
    ''' added to PGR1.
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_ _
                    (ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("24").Capturado = True Then
                    .Item("24").Total = .Item("24").Cap1 * -1
                End If
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Incentive: the same first-non-zero rule as concept 22, fully taxable.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("25").Cap1 <> 0 Then
                    .Item("25").Total = .Item("25").Cap1
                ElseIf .Item("25").Cap2 <> 0 Then
                    .Item("25").Total = .Item("25").Cap2
                ElseIf .Item("25").Cap3 <> 0 Then
                    .Item("25").Total = .Item("25").Cap3
                End If

                .Item("PGR1").Total += .Item("25").Total
                .Item("25").Exento = 0
                .Item("25").Gravado = .Item("25").Total - .Item("25").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rent aid is prorated by the days worked in the period. Example: Cap1 3000 over 15 days gives
    ''' 1500 for company 008 (÷30), 3000 for category C (÷15), and about 1451.61 in a 31-day month
    ''' otherwise.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_ _
                    (ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim lDiasMes As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim lDias As Double
                ' Paid days are vigente, vacation, SEPD and pending days, minus the day totals
                ' held in DIASF, DIASP and DIASS.
                lDias = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total

                lDias -= (.Item("DIASF").Total + .Item("DIASP").Total + .Item("DIASS").Total)

                If .Item("27").Capturado = True Then
                    If mTRABAJADOR.ClaveCompania.Trim() = "008" Then
                        .Item("27").Total = ((.Item("27").Cap1 / 30) * lDias)
                    ElseIf mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        .Item("27").Total = ((.Item("27").Cap1 / 15) * lDias)
                    Else
                        .Item("27").Total = ((.Item("27").Cap1 / lDiasMes) * lDias)
                    End If
                End If

                .Item("PGR1").Total += .Item("27").Total
                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function


End Class
