' Computes one pay period's perceptions for a worker: vacation pay, proportional vacation pay, the
' vacation bonus (concept 21) in several modes, prior-year vacation bonus, productivity award,
' gratification, overpayment discount, incentive and rent aid. None of the functions returns a
' value. Each reads the worker, the period and the concept collection, then writes Total, Exento
' and Gravado into entries looked up by key, and most also add to the shared "PGR1" accumulator.
' Order matters: the proportional bonus reads the totals of 20 and 20A, so those must run first.
' Running 20A also marks 21 as captured, which changes the branch the bonus takes. The bonus's
' exempt part is capped at 15 daily UMA or 15 daily minimum wages, less the "EX21" already
' accumulated for the year. Each routine catches its own exceptions and shows them in a message
' box, so concepts already written before the failure stay written.
Imports System.Windows.Forms

Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MODELO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MODELO

Partial Public Class CLS_CRYSTAL_MELTANIA
    Implements I_FORMULARIO

#Region "ADICIONAL CALCULO PERCEPCIONES  --- ( PERCEPCIONES - FALTAS )"
    '-----------------------------------------------------------------------------------------
    'VACACIONES
    '-----------------------------------------------------------------------------------------

    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '10. Vacaciones
        Try
            ' Captured vacation pay is days in Cap1 times the daily wage, or the amount in Cap2
            ' when Cap1 is 0. For example, 3 days at a daily wage of 500 gives 1500. When not
            ' captured, the days come from the DVAC total instead.
            With mCONCEPTOS
                If .Item("20").Capturado Then
                    If .Item("20").Cap1 <> 0 Then
                        .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                        ' The captured days are also stored on DVAC, so DVAC carries the same day
                        ' count whichever source supplied it.
                        .Item("DVAC").Cap1 = .Item("20").Cap1
                    Else
                        .Item("20").Total = .Item("20").Cap2
                    End If
                Else
                    ' When nothing was captured and DVAC is 0 or negative, neither branch assigns
                    ' 20's Total, so it keeps whatever value it already had and that value is
                    ' still added to PGR1 below.
                    If .Item("DVAC").Total > 0 Then
                        .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                        ' Recording the days in Cap1 lets the uncaptured proportional bonus build
                        ' its own Cap1 from 20.Cap1 plus 20A.Cap1.
                        .Item("20").Cap1 = .Item("DVAC").Total
                    End If
                End If
                ' Vacation pay is treated as fully taxable: Exento is forced to 0, so Gravado
                ' always equals Total.
                .Item("PGR1").Total += .Item("20").Total
                .Item("20").Exento = 0
                .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Accrues vacation pay for this period as a fraction of the yearly vacation entitlement, and
    ''' seeds the vacation bonus (21) with the matching proportional days.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Dia is the number of days in the month of the period's start date, used only to
                ' detect 31-day months.
                Dim Dia As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim QuincenaMes As Integer = 0
                Dim Antiguedad As Integer

                ' QuincenaMes adds one day when all five tests hold. Those tests are a 31-day
                ' month, a period category starting with "Q", a month-end period, a worker type
                ' starting with "C", and PagoConfianza on. For example, 15 paid days become 16.
                If Dia = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                    QuincenaMes = 1
                End If

                ' Completed anniversaries up to the period end, plus one. Someone hired in
                ' December, with a period ending the next January, gets 0 + 1 = 1.
                Antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                Dim FilaCalculo() As DataRow
                ' Looks up the integration table by the trimmed worker type and the seniority
                ' value computed above. Seniority is compared as a quoted literal, and only the
                ' first matching row is used.
                FilaCalculo = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")

                Dim dPROPORCIONAL As Double = 0
                Dim DiasVacaciones As Integer
                Dim Coefi As Double

                ' With no matching row, dPROPORCIONAL stays 0. That makes both 20A's Total and
                ' 21's Cap1 zero.
                If FilaCalculo.Length > 0 Then
                    DiasVacaciones = FilaCalculo(0)("dias_vacaciones")
                    Coefi = FilaCalculo(0)("porcentaje_prima")

                    ' Real division, so 12 vacation days gives 12 / 365 ≈ 0.032877 per paid day.
                    dPROPORCIONAL = DiasVacaciones / 365
                End If

                ' Marking 21 as captured with Cap1 set to the proportional vacation days makes
                ' the later bonus calculation take its captured branch. When those days are 0,
                ' that branch falls through to Cap2.
                .Item("21").Cap1 = dPROPORCIONAL * (.Item("DNOM").Total + .Item("DPEND").Total + QuincenaMes)

                .Item("21").Capturado = True

                ' Cap1 of 20A holds the per-day factor, not a count of days.
                .Item("20A").Cap1 = dPROPORCIONAL
                ' Example: 0.032877 × (15 DNOM + 0 DPEND + 1 QuincenaMes) × 500 daily wage ≈
                ' 263.01.
                .Item("20A").Total = dPROPORCIONAL * (.Item("DNOM").Total + .Item("DPEND").Total + QuincenaMes) * mTRABAJADOR.SueldoDiario
                ' Fully taxable. Unlike concept 20, this amount is not added to PGR1 here.
                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function


    'Ligas:
    'Aguinaldo 140
    'Vacaciones 141
    'Prima Vacional 142
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        '14. Prima Vacacional  
        Try
            ' Dispatches the vacation bonus calculation. Example cap: with a daily UMA of 100,
            ' mExento20 is 15 × 100 = 1500.
            With mCONCEPTOS
                'Definirá la propiedad EXENTO_UMA en lugar de Salario minimo
                Dim mExento20 As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                ' This captured path computes the amount here and splits it against the cap
                ' left for the year, like the routines called below. EXEN and PGR1 are rebuilt
                ' from Exento and Gravado after all perceptions.
                If .Item("21").Capturado Then
                    'SI SE CAPTURO EN PERIODICO
                    If .Item("21").Cap1 <> 0 Then
                        ' Days × daily wage × bonus percentage. For example, 6 days × 500 × 25/100
                        ' = 750.
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    Else
                        If .Item("21").Cap2 <> 0 Then
                            .Item("21").Total = .Item("21").Cap2
                        Else
                            .Item("21").Total = 0
                        End If
                    End If
                    ' EX21 is cleared first, so a zero Total leaves EX21 at 0. Concept 21's own
                    ' Exento and Gravado are not reset in that case.
                    .Item("EX21").Total = 0
                    If .Item("21").Total <> 0 Then
                        ' At year start, or with no annual collection, the full cap applies.
                        ' Otherwise what was already exempted this year is subtracted, and the
                        ' result is floored at 0. For example, 1500 − 1200 = 300 left.
                        If Not (mCONCEPTOSANUALES Is Nothing) AndAlso Not mPERIODO.IsAnioInicio Then
                            mExento20 -= mCONCEPTOSANUALES.Item("EX21").AcumuladoAnual
                            If mExento20 < 0 Then
                                mExento20 = 0
                            End If
                        End If
                        ' A cap larger than the Total exempts the whole amount. Otherwise the cap
                        ' is exempt and the rest taxable: a Total of 750 with 300 of cap left
                        ' gives Exento 300 and Gravado 450.
                        If mExento20 > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("PGR1").Total += (.Item("21").Total - mExento20)
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = mExento20
                            .Item("21").Exento = mExento20
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                Else
                    'CLAVE 003 ENERO 2014
                    If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        ' Company 003 goes to the anniversary method only when its category is
                        ' "C". For company 003 with any other category, nothing is computed on
                        ' this uncaptured path. This captured branch above never touches EXEN,
                        ' while each method called here adds EX21 to it.
                        Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    End If
                    If mTRABAJADOR.ClaveCompania.Trim <> "003" Then
                        ' The mode comes from the global parameters: "P" proportional, "A"
                        ' anniversary, "C" captured. Any other value leaves concept 21 unchanged.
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

    '012.- CALCULA PRIMA VACACIONAL DE FORMA PROPORCIONAL 
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Computes the bonus either from a capture or as a percentage of the period's vacation pay
        ' (20 plus 20A), then splits it against the yearly exempt cap.
        Try
            With mCONCEPTOS

                'Definirá la propiedad EXENTO_UMA en lugar de Salario minimo
                Dim mExento20 As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                'SI SE CAPTURO PRIMA VACACIONAL 
                If .Item("21").Capturado Then
                    'DIAS DE PRIMA VACACIONAL
                    If .Item("21").Cap1 <> 0 Then
                        ' The captures are tried in order, and the first non-zero one wins: Cap1
                        ' days, then Cap2 amount, then Cap3 percentage.
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    Else
                        If .Item("21").Cap2 <> 0 Then
                            'IMPORTE DE PRIMA VAC.
                            .Item("21").Total = .Item("21").Cap2
                        Else
                            If .Item("21").Cap3 <> 0 Then
                                'PORCENTAJE SOBRE VACACIONES
                                .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                            Else
                                .Item("21").Total = 0
                            End If
                        End If
                    End If
                Else
                    ' When not captured, the bonus is f_pvaca percent of this period's vacation
                    ' pay. Cap1 then records the sum of the two vacation Cap1 values.
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                    .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                End If

                ' With an annual collection, only the cap not yet used this year is available. At
                ' year start the full cap applies.
                If Not (mCONCEPTOSANUALES Is Nothing) Then
                    Dim EX06 As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                    Dim DVaca As Double
                    If mPERIODO.IsAnioInicio Then
                        DVaca = mExento20
                    Else
                        ' When the cap and the accumulated amount print identically, the remainder
                        ' is forced to exactly 0 rather than a tiny floating-point leftover.
                        If mExento20.ToString = EX06.AcumuladoAnual.ToString Then
                            DVaca = 0
                        Else
                            DVaca = mExento20 - EX06.AcumuladoAnual
                        End If
                    End If
                    ' An accumulated amount above the cap would give a negative remainder, so it
                    ' is floored at 0. That makes the whole bonus taxable through the last branch
                    ' below.
                    If DVaca < 0 Then
                        DVaca = 0
                    End If
                    'EXENTO
                    If DVaca > .Item("21").Total Then
                        ' There are three outcomes: the remaining cap covers everything, it covers
                        ' part of the bonus, or it is used up and the bonus is fully taxable.
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    ElseIf DVaca > 0 Then
                        .Item("EX21").Total = DVaca
                        .Item("21").Exento = DVaca
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else 'DVACA = 0 
                        .Item("EX21").Total = 0
                        .Item("21").Exento = 0
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                Else
                    ' Without an annual collection, the full cap is applied in every period, with
                    ' no yearly tracking.
                    If (mExento20) > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("PGR1").Total += (.Item("21").Total - mExento20)
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = mExento20
                        .Item("21").Exento = mExento20
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If
                ' EXEN gains this period's exempt bonus, so this method should run once per
                ' calculation.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    '013.- CALCULA PRIMA VACACIONAL A LA FECHA ANIVERSARIO ---------------------------------------------------------------------------
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' DiasVACACIONALES and ExentoDiasVaca are filled from the worker's f_vaca (days) and
        ' f_pvaca (percentage). mEX21 is the exempt cap left for the year.
        Dim DiasVACACIONALES As Integer = 0
        Dim ExentoDiasVaca As Integer = 0
        Dim mEX21 As Double

        Try
            With mCONCEPTOS
                Dim mExento20 As Double
                Dim TotalPeriodoVac As String
                Dim FechaAAplicar As Date
                Dim FechaFinAplicar As Date
                Dim FVacaciones As Date
                Dim DiasCalculados As Boolean = False

                ' Company 003 with category factor "S" (compared without trimming) is handled
                ' entirely by the proportional method. That method also updates EXEN itself.
                If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor = "S" Then
                    Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                Else
                    'Definirá la propiedad EXENTO_UMA en lugar de Salario minimo
                    mExento20 = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                    'DEFINO LA FECHA DE INGRESO O ALTA
                    FVacaciones = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                    'veririca si es año bisiesto  22/02/2010
                    If mPERIODO.IsBisiesto = False And FVacaciones.Day.ToString = "29" And FVacaciones.Month.ToString = "2" Then
                        ' A February 29 hire date would not exist in a non-leap period year, so it
                        ' is moved back one day and the date string below still parses.
                        FVacaciones = FVacaciones.AddDays(-1)
                    End If

                    ' Builds this year's anniversary as a day/month/year string. CDate later
                    ' parses it by the current culture's date order, so a day-first culture is
                    ' assumed.
                    TotalPeriodoVac = FVacaciones.Day.ToString + "/" + FVacaciones.Month.ToString + "/" + mPERIODO.Ejercicio.ToString.Trim
                    ' "PA" uses the period's own dates as the window and is always eligible.
                    If (gPARAMS02.Frecuencia_PrimaVac.Trim = "PA") Then
                        FechaAAplicar = mPERIODO.FechaInicial
                        FechaFinAplicar = mPERIODO.FechaFinal
                        DiasCalculados = True
                    End If

                    ' "IM" and "FM" widen the window to the whole accumulation month. The bonus is
                    ' paid only in that month's first period ("IM") or last period ("FM"), so an
                    ' anniversary is counted once per month.
                    If (gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM") Then
                        FechaAAplicar = "1/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                        FechaFinAplicar = mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                        If mPERIODO.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                            DiasCalculados = True
                        End If
                        If mPERIODO.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                            DiasCalculados = True
                        End If
                    End If

                    DiasVACACIONALES = mTRABAJADOR.f_vaca
                    ExentoDiasVaca = mTRABAJADOR.f_pvaca

                    ' Pays only when the window is open, the hire date is before the window's
                    ' start, and the anniversary falls inside the window. For example, an
                    ' anniversary on the 10th with a window from the 1st to the 15th pays,
                    ' provided the hire was in an earlier year.
                    If DiasCalculados = True And (FVacaciones < FechaAAplicar And FechaAAplicar <= CDate(TotalPeriodoVac) And FechaFinAplicar >= CDate(TotalPeriodoVac)) Then

                        ' Example: 12 days × 500 × 25/100 = 1500. Cap1 records the days paid.
                        .Item("21").Total = DiasVACACIONALES * mTRABAJADOR.SueldoDiario * (ExentoDiasVaca / 100)
                        .Item("21").Cap1 = DiasVACACIONALES

                        If mTRABAJADOR.ClaveCompania.Trim = "009" Then
                            ' For company 009, Cap3 holds the bonus spread per day of the year
                            ' (1500 / 365 ≈ 4.11), and Total becomes that daily rate times DVaca.
                            .Item("21").Cap3 = .Item("21").Total / 365
                            Dim DVaca As Integer = DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(FVacaciones.Day.ToString + "/" + FVacaciones.Month.ToString + "/" & mPERIODO.Ejercicio), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) And (mPERIODO.FechaFinal >= CDate(FVacaciones.Day.ToString + "/" + FVacaciones.Month.ToString + "/" & mPERIODO.Ejercicio))
                            .Item("21").Total = (CDbl(.Item("21").Cap3)) * DVaca
                        End If


                        '--------------------------------------------------------------
                        'CALCULAMOS EL EXCENTO
                        '--------------------------------------------------------------
                        If Not (mCONCEPTOSANUALES Is Nothing) Then

                            ' This is the same remaining-cap logic as the proportional method: the
                            ' full cap at year start, and an exact 0 when cap and accumulated
                            ' print alike.
                            Dim EX06 As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                            If mPERIODO.IsAnioInicio Then
                                mEX21 = mExento20
                            Else
                                If mExento20.ToString.Trim = EX06.AcumuladoAnual.ToString.Trim Then
                                    mEX21 = 0
                                Else
                                    mEX21 = mExento20 - EX06.AcumuladoAnual
                                End If
                            End If
                            ' A negative remainder is floored at 0, which makes the whole bonus
                            ' taxable.
                            If mEX21 < 0 Then
                                mEX21 = 0
                            End If

                            'EXENTO 
                            If mEX21 > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            ElseIf mEX21 > 0 Then
                                .Item("EX21").Total = mEX21
                                .Item("21").Exento = mEX21
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            ElseIf mEX21 = 0 Then
                                .Item("EX21").Total = 0
                                .Item("21").Exento = 0
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        Else
                            ' Without an annual collection, the full cap applies each period. Any
                            ' excess over the cap is taxable.
                            If .Item("21").Total > (mExento20) Then
                                .Item("EX21").Total = mExento20
                                .Item("PGR1").Total += (.Item("21").Total - mExento20)
                                .Item("21").Exento = mExento20
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If
                    End If
                    ' This runs even when the anniversary test failed. In that case EX21 is not
                    ' reassigned, so EXEN gains whatever EX21's Total already held.
                    .Item("EXEN").Total += .Item("EX21").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    'calculo de c124 sume e impuestos
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        '*********************************************************
        'CLAVE 124 CAPTURADA CALCULA TOTAL
        'ENTRADA EN DIAS YA SEA CAP1,CAP2,
        '*********************************************************

        Try
            ' Used when the bonus mode is "C". When concept 21 is captured, days in Cap1 are
            ' priced at f_pvaca percent, otherwise the amount in Cap3 is used. When it is not
            ' captured, Total is left as it was and only the exempt split runs.
            With mCONCEPTOS
                'Definirá la propiedad EXENTO_UMA en lugar de Salario minimo
                Dim mExento20 As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                'SI SE CAPTURO PRIMA VACACIONAL 
                If .Item("21").Capturado Then
                    'DIAS DE PRIMA VACACIONAL
                    If .Item("21").Cap1 <> 0 Then
                        ' Cap2 is overwritten with the worker's bonus percentage, so any Cap2
                        ' capture is replaced. For example, 6 days × 500 × 25/100 = 750.
                        .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                    Else
                        'IMPORTE DE PRIMA VAC.
                        .Item("21").Total = .Item("21").Cap3
                    End If
                End If
                If Not (mCONCEPTOSANUALES Is Nothing) Then
                    Dim EX06 As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                    Dim DVaca As Double
                    If mPERIODO.IsAnioInicio Then
                        DVaca = mExento20
                    Else
                        ' Unlike the other bonus methods, there is no printed-value comparison
                        ' here. The plain difference is taken and then floored at 0.
                        DVaca = mExento20 - EX06.AcumuladoAnual
                    End If
                    If DVaca < 0 Then
                        DVaca = 0
                    End If
                    'EXENTO
                    If DVaca > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    ElseIf DVaca > 0 Then
                        .Item("EX21").Total = DVaca
                        .Item("21").Exento = DVaca
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else 'DVACA = 0
                        .Item("EX21").Total = 0
                        .Item("21").Exento = 0
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                Else
                    ' Without an annual collection, the full cap is applied to this period alone.
                    If (mExento20) > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("PGR1").Total += (.Item("21").Total - mExento20)
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = mExento20
                        .Item("21").Exento = mExento20
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If
                ' EXEN accumulates this period's exempt bonus, so this should run once per
                ' calculation.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    'CLAVE 083
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '*********************************************************
        'CLAVE 083 P. DE VAC. DE EJER. ANT. GRAV. 
        'CLAVE 229 P. DE VAC. DE EJER. ANT. EX. 
        '*********************************************************
        Try
            ' The prior-year vacation bonus is taken as the amount in Cap1 when captured. It is
            ' entirely taxable and added to PGR1 whole.
            With mCONCEPTOS
                If .Item("21A").Capturado Then
                    .Item("21A").Total = .Item("21A").Cap1
                End If
                ' When not captured, the existing Total is still added to PGR1.
                .Item("PGR1").Total += .Item("21A").Total
                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function

    'CLAVE 022
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '*********************************************************
        'DESCRIPCION: PREMIO X PRODUCTIVIDAD
        'CLAVE 022 PREMIO PRODUCTIV.I.S.R. 
        ' T = MONTO CAP1 + CAP2 + CAP3 
        '*********************************************************
        Try
            ' Takes the first non-zero of Cap1, Cap2 and Cap3, not their sum, and does not check
            ' Capturado. When all three are 0, Total keeps its current value.
            With mCONCEPTOS
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If

                ' The productivity award has no exempt part, so all of it adds to PGR1 and to
                ' Gravado.
                .Item("PGR1").Total += .Item("22").Total
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '*********************************************************
        'DESCRIPCION: GRATIFICACIÓN 10 DE MAYO
        ' T = MONTO CAP1
        '*********************************************************
        Try
            ' When captured, Total is the amount in Cap1. Otherwise the existing Total is kept and
            ' still added to PGR1.
            With mCONCEPTOS
                'Clave 023 Gratificación del 10 de mayo, día del maestro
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

    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '*********************************************************
        'CLAVE 024 DESCUENTO POR PAGOS EN EXCESO 
        ' T = IMPORTE CAP1
        '*********************************************************
        Try
            ' The captured amount is stored negated, so 200 in Cap1 becomes −200. Unlike the other
            ' perceptions, it is not added to PGR1.
            With mCONCEPTOS
                If .Item("24").Capturado Then
                    .Item("24").Total = .Item("24").Cap1 * -1
                End If
                ' Gravado equals the negative Total, so this entry lowers whatever total sums
                ' Gravado.
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function
    'CLAVE 021
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '*********************************************************
        'DESCRIPCION: BONO , INCENTIVO ,
        'CLAVE 021  INCENTIVO 
        ' T = IMPORTE CAP1 CAP2 CAP3 
        '*********************************************************
        Try
            ' Like the productivity award, this uses the first non-zero capture and ignores
            ' Capturado. Everything is taxable and added to PGR1.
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


    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Rent aid is a captured monthly amount prorated by days worked in the period.
            With mCONCEPTOS
                Dim Dia As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim DiasTrab As Double
                ' Days worked are the sum of DVIG, DVAC, SEPD and DPEND, minus the three absence
                ' counts. For example, 15 + 0 + 0 + 0 − 1 gives 14.
                DiasTrab = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                DiasTrab -= .Item("DIASF").Total + .Item("DIASP").Total + .Item("DIASS").Total
                If .Item("27").Capturado Then
                    ' The divisor is 30 for company 008, 15 for category "C", and otherwise the
                    ' days in the start month. Example with 3000 and 15 days: company 008 gives
                    ' 1500, category "C" gives 3000, and a 31-day month gives ≈ 1451.61.
                    If mTRABAJADOR.ClaveCompania.Trim = "008" Then
                        .Item("27").Total = (.Item("27").Cap1 / 30) * DiasTrab
                    ElseIf mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        .Item("27").Total = (.Item("27").Cap1 / 15) * DiasTrab
                    Else
                        .Item("27").Total = (.Item("27").Cap1 / Dia) * DiasTrab
                    End If
                End If
                ' When not captured, the existing Total is kept. Either way it is fully taxable
                ' and added to PGR1.
                .Item("PGR1").Total += .Item("27").Total
                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function

#End Region


End Class
