' Computes a group of payroll concepts for one worker and period: vacation pay, proportional
' vacation, vacation premium, prior-year premium, productivity award, bonus, overpayment discount,
' incentive and rent aid. Each routine writes Total, Exento and Gravado into the shared concept
' collection, keyed by codes such as "20" or "21". Most routines also add their amount to the
' running "PGR1" total, and the premium variants add the exempt part "EX21" into "EXEN", so
' calling a routine twice counts its amount twice. p_20A_VacacionesProporcionNom marks "21" as
' captured, and the proportional premium reads "20" and "20A", so the vacation routines must run
' before the premium. Errors are caught per routine and shown in a message box, leaving the
' concepts as far as they were filled.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_CRYSTAL_LORRITOR_505
    Implements I_FORMULARIO

    ''' <summary>
    ''' Vacation pay "20". A captured nonzero Cap1 is a day count priced at the daily wage and
    ''' copied to DVAC.Cap1. A captured Cap1 of zero takes Cap2 as the amount. When "20" is not
    ''' captured, DVAC.Total days are priced. Example: Cap1 5 and SueldoDiario 400 give Total 2000.
    ''' When not captured and DVAC.Total is zero, Total keeps whatever it already held.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                If mCONCEPTOS.Item("20").Capturado Then
                    If mCONCEPTOS.Item("20").Cap1 <> 0 Then
                        mCONCEPTOS.Item("20").Total = mCONCEPTOS.Item("20").Cap1 * .SueldoDiario
                        mCONCEPTOS.Item("DVAC").Cap1 = mCONCEPTOS.Item("20").Cap1
                    Else
                        mCONCEPTOS.Item("20").Total = mCONCEPTOS.Item("20").Cap2
                    End If
                Else
                    If mCONCEPTOS.Item("DVAC").Total > 0 Then
                        mCONCEPTOS.Item("20").Total = .SueldoDiario * mCONCEPTOS.Item("DVAC").Total
                        mCONCEPTOS.Item("20").Cap1 = mCONCEPTOS.Item("DVAC").Total

                    End If
                End If

                ' The whole vacation amount counts as taxable, so it goes into PGR1 and Gravado
                ' equals Total.
                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("20").Total
                mCONCEPTOS.Item("20").Exento = 0
                mCONCEPTOS.Item("20").Gravado = mCONCEPTOS.Item("20").Total - mCONCEPTOS.Item("20").Exento

            End With
        Catch ex As Exception
            ' The message names the routine, and calculation continues with whatever values were
            ' already written; the function itself returns Nothing.
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Proportional vacation "20A" looks up the worker type's vacation days for the current
    ''' seniority year and turns them into a per-day share (days / 365). That share is applied to
    ''' the paid days DNOM plus DPEND plus vAdd at the daily wage. The same share is stored in
    ''' "21".Cap1 and "21" is marked captured, so a later p_21_PRIMA_VACACIONAL_ call takes its
    ''' captured branch and prices that Cap1. Nothing is added to PGR1 here.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' These are the days of the month in which the period starts; only a 31-day month
                ' can trigger the extra day below.
                Dim Dia_Mes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim r() As DataRow
                'Vacaciones
                'Prima Vacacional
                Dim vAdd As Integer = 0
                ' vAdd adds one day only when all five conditions hold: a 31-day month, a period
                ' category starting with "Q", a period that closes the month, a worker type
                ' starting with "C", and the PagoConfianza parameter switched on.
                If Dia_Mes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And MOD_GLOBAL.gPARAMS02.PagoConfianza Then vAdd = 1

                'Vacaciones Acumuladas
                Dim vVacaciones, vAntiguedadEnAnios As Integer
                Dim vPrima As Double
                ' DateDiff by year counts calendar-year boundaries crossed, not full years, and
                ' then 1 is added. For example, hired 01/11/2020 with a period ending 15/01/2023
                ' gives 3 + 1 = 4.
                vAntiguedadEnAnios = DateAndTime.DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                ' Quotes in the worker type are doubled so the filter expression stays valid. Only
                ' the first matching row is used; with no match the share stays 0, so "20A" and
                ' "21".Cap1 come out 0.
                r = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & vAntiguedadEnAnios & "'")
                Dim vPrimaVacacionales As Double = 0
                If r.Length > 0 Then
                    vVacaciones = r(0).Item("dias_vacaciones")
                    vPrima = r(0).Item("porcentaje_prima")
                    ' Example: 12 vacation days give 12 / 365 ≈ 0.032877 per day worked.
                    vPrimaVacacionales = vVacaciones / 365
                End If

                .Item("21").Cap1 = vPrimaVacacionales
                .Item("21").Capturado = True


                .Item("20A").Cap1 = vPrimaVacacionales
                ' Continuing the example: DNOM 15, DPEND 0, vAdd 1 and daily wage 400 give
                ' 0.032877 × 16 × 400 ≈ 210.41, all of it taxable.
                .Item("20A").Total = vPrimaVacacionales * (.Item("DNOM").Total + .Item("DPEND").Total + vAdd) * mTRABAJADOR.SueldoDiario
                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Vacation premium "21". When captured, Cap1 days are priced at the daily wage times the
    ''' worker's percentage f_pvaca, or else Cap2 is taken as the amount. The result is then split
    ''' against an exempt ceiling of 15 times a daily base. When not captured, the routine hands off
    ''' to the proportional, anniversary or captured variant, chosen by company and the
    ''' TipoPrimaVacacional parameter. Unlike the captured branch here, those variants add EX21 into
    ''' EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The concept's Exento_UMA flag picks whether UMA_Diario or SalarioMinimoDf is
                ' multiplied by 15. IIf evaluates both sides, so both parameters are read either
                ' way.
                Dim Exento As Double = IIf(.Item("21").Exento_UMA, MOD_GLOBAL.gPARAMS02.UMA_Diario * 15, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf * 15)

                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then
                        ' Example: Cap1 6, daily wage 400 and f_pvaca 25 give 6 × 400 × 0.25 =
                        ' 600.
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    Else
                        .Item("21").Total = 0
                    End If

                    .Item("EX21").Total = 0
                    If .Item("21").Total <> 0 Then
                        ' With a ceiling of 1500, a Total of 600 is all exempt; a Total of 2000
                        ' has 1500 exempt and 500 taxable. No yearly accumulation is consulted in
                        ' this branch.
                        If Exento > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("PGR1").Total += (.Item("21").Total - Exento)
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = Exento
                            .Item("21").Exento = Exento
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                Else
                    ' Company "003" with category "C" always uses the anniversary rule, whatever
                    ' the parameter says. Company "003" with any other category gets no premium
                    ' calculated from this branch.
                    If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    End If

                    If mTRABAJADOR.ClaveCompania.Trim <> "003" Then
                        ' If TipoPrimaVacacional is none of "P", "A" or "C", "21" is left
                        ' untouched.
                        If MOD_GLOBAL.gPARAMS02.TipoPrimaVacacional = "P" Then
                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        ElseIf MOD_GLOBAL.gPARAMS02.TipoPrimaVacacional = "A" Then
                            p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        ElseIf MOD_GLOBAL.gPARAMS02.TipoPrimaVacacional = "C" Then
                            p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        End If
                    End If


                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try

    End Function

    ''Utilizada para todas..
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' A captured value is read as days (Cap1), as an amount (Cap2) or as a percentage of the
        ' vacation totals (Cap3). Otherwise the premium is f_pvaca percent of "20" plus "20A", so
        ' both must already be computed for this period. The exempt part is then limited by what
        ' remains of the yearly ceiling, or by the single ceiling when no annual collection is
        ' given.
        Try
            With mCONCEPTOS
                Dim Exento As Double = IIf(.Item("21").Exento_UMA, MOD_GLOBAL.gPARAMS02.UMA_Diario * 15, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf * 15)

                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)

                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2

                    ElseIf .Item("21").Cap3 <> 0 Then
                        ' Example: "20" 2000, "20A" 210.41 and Cap3 25 give 2210.41 × 0.25 ≈
                        ' 552.60.
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)

                    Else
                        .Item("21").Total = 0
                    End If

                Else
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                    .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1

                End If

                'Acumulados
                If Not mCONCEPTOSANUALES Is Nothing Then
                    ' The remaining exemption, valor, is the ceiling minus the EX21 already
                    ' accumulated this year; on the first period of the year the full ceiling
                    ' applies. Example: ceiling 1500, accumulated 1200 and premium 552.60 give
                    ' EX21 300 and taxable 252.60.
                    Dim vEX21 As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                    Dim valor As Double
                    If mPERIODO.IsAnioInicio Then
                        valor = Exento
                    Else
                        ' The two values are compared as text, so only an exact textual match
                        ' counts as a used-up ceiling. Anything else falls to the subtraction, and
                        ' a negative result is clamped to 0 below.
                        If Exento.ToString() = vEX21.AcumuladoAnual.ToString Then
                            valor = 0
                        Else
                            valor = Exento - vEX21.AcumuladoAnual
                        End If
                    End If
                    If valor < 0 Then valor = 0
                    ' There are three outcomes. Room larger than the premium exempts all of it,
                    ' positive room exempts just that much, and no room makes the whole premium
                    ' taxable.
                    If valor > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    ElseIf valor > 0 Then
                        .Item("EX21").Total = valor
                        .Item("21").Exento = valor
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = 0
                        .Item("21").Exento = 0
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                Else
                    ' Without annual data, the single 15-times ceiling is applied to this period
                    ' alone.
                    If Exento > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("PGR1").Total += (.Item("21").Total - Exento)
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = Exento
                        .Item("21").Exento = Exento
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If


                ' EX21 is set on every path above, so each call adds this period's premium
                ' exemption to EXEN once.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Anniversary premium pays the full f_vaca days at f_pvaca percent, but only in the window
    ''' that contains the worker's anniversary within the period's fiscal year. It then applies the
    ''' same yearly exemption split as the proportional variant. Company "003" with category "S" is
    ''' handed to the proportional routine instead. In any other period "21" is not recalculated,
    ''' yet EX21's current total is still added to EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Exit Function skips the EXEN addition at the end, which the proportional routine
                ' has already made. CategoriaFactor is compared untrimmed here.
                If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor = "S" Then
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    Exit Function
                End If

                Dim vDiasVacaciones, vPorcentaje As Integer
                Dim Exento As Double

                Exento = IIf(.Item("21").Exento_UMA, MOD_GLOBAL.gPARAMS02.UMA_Diario * 15, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf * 15)
                ' A Date left at its default compares equal to Nothing, so a missing FechaIngreso
                ' falls back to FechaAlta.
                Dim vdFechaAniversario As Date = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                ' Without the shift, building 29/2 for a non-leap Ejercicio below would give text
                ' that CDate cannot turn into a date.
                If Not mPERIODO.IsBisiesto Then
                    'Si la fecha de ingreso es 29 de febrero, en años no bisiestos sera 28
                    If vdFechaAniversario.Day.ToString() = "29" And vdFechaAniversario.Month.ToString = "2" Then
                        vdFechaAniversario = vdFechaAniversario.AddDays(-1)
                    End If
                End If

                ' This is the anniversary as day/month/year text in the period's Ejercicio. CDate
                ' parses it later, so it relies on a day-first date format.
                Dim vFechaEjercicioAniversario As String = vdFechaAniversario.Day.ToString + "/" + vdFechaAniversario.Month.ToString + "/" + mPERIODO.Ejercicio.ToString.Trim
                Dim vdFechaInicioFijo As Date
                Dim vdFechaFinFijo As Date

                Dim vbQuincenal As Boolean = False
                ' With "PA", the window is the period itself and every period is eligible.
                If MOD_GLOBAL.gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                    vdFechaInicioFijo = mPERIODO.FechaInicial
                    vdFechaFinFijo = mPERIODO.FechaFinal
                    vbQuincenal = True
                End If

                ' With "IM" or "FM", the window is the whole accumulation month, built as
                ' day/month/year text. Only the month's first ("IM") or closing ("FM") period is
                ' eligible. Any other Frecuencia_PrimaVac leaves vbQuincenal False, and nothing is
                ' paid.
                If MOD_GLOBAL.gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or MOD_GLOBAL.gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    vdFechaInicioFijo = "1" & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                    vdFechaFinFijo = mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                    If mPERIODO.IsMesInicio And MOD_GLOBAL.gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then vbQuincenal = True
                    If mPERIODO.IsMesFin And MOD_GLOBAL.gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then vbQuincenal = True
                End If

                vDiasVacaciones = mTRABAJADOR.f_vaca
                ' vPorcentaje is an Integer, so a fractional f_pvaca is rounded before use.
                vPorcentaje = mTRABAJADOR.f_pvaca

                ' The premium is paid only if the worker joined before the window opens and this
                ' year's anniversary falls inside it; someone hired inside the window gets nothing
                ' yet. Example: hired 10/03/2019 with a "PA" period of 01/03/2024–15/03/2024 in
                ' Ejercicio 2024 puts 10/03/2024 inside the window, so f_vaca 12, wage 400 and
                ' f_pvaca 25 give 1200.
                If (vbQuincenal) And vdFechaAniversario < vdFechaInicioFijo And vdFechaInicioFijo <= CDate(vFechaEjercicioAniversario) And vdFechaFinFijo >= CDate(vFechaEjercicioAniversario) Then

                    Dim vAniosACalcular As Integer = Math.Truncate(DateAndTime.DateDiff(DateInterval.Day, vdFechaAniversario, mPERIODO.FechaInicial.AddMonths(-2), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) / 365)
                    .Item("21").Total = vDiasVacaciones * mTRABAJADOR.SueldoDiario * (vPorcentaje / 100)
                    .Item("21").Cap1 = vDiasVacaciones

                    ' For company "009", Cap3 keeps the premium divided by 365, and Total is then
                    ' recomputed from Cap3 with the expression below.
                    If mTRABAJADOR.ClaveCompania.Trim = "009" Then
                        .Item("21").Cap3 = .Item("21").Total / 365
                        Dim vAniosACalcularReal As Integer = DateAndTime.DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(vdFechaAniversario.Day.ToString + "/" + vdFechaAniversario.Month.ToString + "/" & mPERIODO.Ejercicio.ToString.Trim), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                        Dim vPeriodReinicioAniversario As Integer = (mPERIODO.FechaFinal >= CDate(vdFechaAniversario.Day.ToString + "/" + vdFechaAniversario.Month.ToString + "/" & mPERIODO.Ejercicio.ToString.Trim))
                        .Item("21").Total = .Item("21").Cap3 * (vAniosACalcularReal And vPeriodReinicioAniversario)

                    End If

                    ' This is the same remaining-ceiling split as in the proportional routine,
                    ' except that the text comparison here trims both sides.
                    If Not mCONCEPTOSANUALES Is Nothing Then
                        Dim vEX21 As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                        Dim valor As Double
                        If mPERIODO.IsAnioInicio Then
                            valor = Exento
                        Else
                            If Exento.ToString.Trim() = vEX21.AcumuladoAnual.ToString.Trim Then
                                valor = 0
                            Else
                                valor = Exento - vEX21.AcumuladoAnual
                            End If
                        End If
                        If valor < 0 Then valor = 0
                        If valor > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf valor > 0 Then
                            .Item("EX21").Total = valor
                            .Item("21").Exento = valor
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf valor = 0 Then
                            .Item("EX21").Total = 0
                            .Item("21").Exento = 0
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    Else
                        ' Without annual data, the ceiling applies to this period alone. When the
                        ' premium reaches it, the taxable excess is also added to PGR1.
                        If Exento > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = Exento
                            .Item("PGR1").Total += (.Item("21").Total - Exento)
                            .Item("21").Exento = Exento
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                End If
                ' This also runs when no anniversary fell in the window, adding whatever EX21
                ' already held.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured-only premium. With a nonzero Cap1, the worker's f_pvaca is stored in Cap2 and used
    ''' as the percentage; otherwise Cap3 is taken as the amount. If "21" is not captured, its Total
    ''' is left as it was, but the exemption split and the EXEN addition still run on it.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS


                Dim Exento As Double = IIf(.Item("21").Exento_UMA, MOD_GLOBAL.gPARAMS02.UMA_Diario * 15, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf * 15)
                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                    Else
                        .Item("21").Total = .Item("21").Cap3
                    End If
                End If
                If Not mCONCEPTOSANUALES Is Nothing Then
                    Dim vEX21 As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                    Dim valor As Double
                    If mPERIODO.IsAnioInicio Then
                        valor = Exento
                    Else
                        ' There is no text comparison here: the remaining ceiling is always
                        ' computed by subtraction and then clamped at 0 below.
                        valor = Exento - vEX21.AcumuladoAnual
                    End If
                    If valor < 0 Then valor = 0
                    If valor > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    ElseIf valor > 0 Then
                        .Item("EX21").Total = valor
                        .Item("21").Exento = valor
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = 0
                        .Item("21").Exento = 0
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                Else
                    If Exento > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("PGR1").Total += (.Item("21").Total - Exento)
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = Exento
                        .Item("21").Exento = Exento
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
    ''' Prior-year premium "21A". A captured Cap1 becomes Total, which is fully taxable and added to
    ''' PGR1 whether captured or not.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("21A").Capturado Then .Item("21A").Total = .Item("21A").Cap1
                .Item("PGR1").Total += .Item("21A").Total
                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Productivity award "22" takes the first nonzero of Cap1, Cap2 and Cap3 without checking
    ''' Capturado. If all three are 0, Total keeps its earlier value. The amount is fully taxable
    ''' and added to PGR1.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Bonus "23" works like "21A": a captured Cap1 becomes Total, which is fully taxable and
    ''' always added to PGR1.
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("23").Capturado Then .Item("23").Total = .Item("23").Cap1
                .Item("PGR1").Total += .Item("23").Total
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Overpayment discount "24" stores a captured Cap1 negated, so 500 becomes −500. Unlike the
    ''' other concepts here, it is not added to PGR1.
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("24").Capturado Then .Item("24").Total = .Item("24").Cap1 * -1
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Incentive "25" follows the same first-nonzero rule as "22", taxable and added to PGR1.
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
    ''' Rent aid "27" prorates a captured monthly Cap1 by days. The day count is DVIG plus DVAC,
    ''' SEPD and DPEND, minus DIASF, DIASP and DIASS. The per-day amount divides by 30 for company
    ''' "008", by 15 for category "C", and otherwise by the days of the month in which the period
    ''' starts.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Dia_Mes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim vCalculo As Double
                vCalculo = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                vCalculo = vCalculo - (.Item("DIASF").Total + .Item("DIASP").Total + .Item("DIASS").Total)
                If .Item("27").Capturado Then
                    If mTRABAJADOR.ClaveCompania.Trim = "008" Then
                        .Item("27").Total = (.Item("27").Cap1 / 30) * vCalculo
                    ElseIf mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        .Item("27").Total = (.Item("27").Cap1 / 15) * vCalculo
                    Else

                        ' Example: Cap1 3000, a 31-day month and 15 net days give 3000 / 31 × 15 ≈
                        ' 1451.61.
                        .Item("27").Total = (.Item("27").Cap1 / Dia_Mes) * vCalculo
                    End If
                End If
                ' When "27" is not captured, Total keeps its prior value and is still added to
                ' PGR1.
                .Item("PGR1").Total += .Item("27").Total
                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function
End Class
End Namespace
