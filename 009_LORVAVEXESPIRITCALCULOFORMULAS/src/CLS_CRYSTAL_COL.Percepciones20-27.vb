' Computes one worker's vacation pay, vacation premium and several other earnings for a payroll
' period. Results are written into the shared concept collection by key (Total, Exento, Gravado
' and the Cap fields) rather than returned. Routines read captured inputs, worker data, period
' dates and global parameters, and most add their total to the PGR1 accumulator.
' p_21_PRIMA_VACACIONAL_ dispatches to proportional, anniversary or captured variants, which split
' the premium into exempt and taxable parts against a cap of 15 daily UMA or minimum wages,
' reduced by the year's EX21 accumulation when given. Some routines read totals that others write,
' so call order changes the results.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Data
Imports Zalbeno_INVERT
Imports System.Data.SqlClient


Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS

    Partial Public Class CLS_CRYSTAL_COL : Implements I_FORMULARIO


        ''' <summary>
        ''' Vacation pay for concept 20, valued at the worker's SueldoDiario. The day count comes
        ''' either from a capture on 20 or from the DVAC total. The whole amount is taxable and is
        ''' added to PGR1.
        ''' </summary>
        Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            ' Any exception is shown in a message box and swallowed, so the caller continues with
            ' a collection that may be only partly updated. The function declares no return type;
            ' its result is the set of concept values it writes.
            Try

                ' The inner With on mCONCEPTOS takes precedence, so every leading-dot member below
                ' refers to the concept collection. The worker is reached only through its full
                ' name.
                With mTRABAJADOR
                    With mCONCEPTOS

                        If .Item("20").Capturado = True Then

                            ' Cap1 holds days. Example: Cap1 = 6 with SueldoDiario = 500 gives
                            ' Total 3000, and DVAC.Cap1 is set to 6 so the DVAC concept carries
                            ' the captured count.
                            If .Item("20").Cap1 <> 0 Then
                                .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                                mCONCEPTOS.Item("DVAC").Cap1 = mCONCEPTOS.Item("20").Cap1

                            Else
                                ' With no day count, Cap2 is taken as a ready-made amount.
                                .Item("20").Total = .Item("20").Cap2

                            End If


                        Else

                            ' Without a capture, the days come from the DVAC total. If that total
                            ' is zero or negative, Total keeps whatever value it already had.
                            If .Item("DVAC").Total > 0 Then
                                .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                                .Item("20").Cap1 = .Item("DVAC").Total

                            End If

                        End If


                        ' This addition runs whether or not Total was set above, so an earlier
                        ' value still counts toward PGR1.
                        .Item("PGR1").Total += .Item("20").Total

                        ' Exento is forced to zero, so Gravado always equals Total for this
                        ' concept.
                        .Item("20").Exento = 0
                        .Item("20").Gravado = .Item("20").Total - .Item("20").Exento

                    End With

                End With

            Catch ex As Exception

                MessageBox.Show("p_20_VACACIONES_: " & ex.Message)

            End Try

        End Function

        ''' <summary>
        ''' Proportional vacation accrual (20A) for the period. The entitled vacation days for the
        ''' worker's type and year of service are spread over 365 days. It also seeds concept 21 as
        ''' captured with the same daily fraction. Example: 12 entitled days give D_VACA = 12/365 ≈
        ''' 0.03288. With DNOM 15, DPEND 0, the extra day 1 and SueldoDiario 500, Total ≈ 0.03288 ×
        ''' 16 × 500 ≈ 263.01, all of it taxable.
        ''' </summary>
        Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim D_VACA As Double

                With mCONCEPTOS

                    Dim dExento_Vac_Doble As Integer = 0
                    ' Month length is taken from the period's start date, so a period spanning two
                    ' months uses the first month.
                    Dim Dias_Mes As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                    ' One extra day is added to the accrual base only when all five conditions
                    ' hold: a 31-day month, a period category starting with "Q", a period that
                    ' closes the month, a worker type starting with "C", and the PagoConfianza
                    ' parameter set. Mid(…, 1, 1) compares only the first character.
                    If Dias_Mes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                        'Son 31 dias
                        ' Se especifica si es tipo Confianza (C)
                        dExento_Vac_Doble = 1
                    End If
                    ' Completed years of service plus 1 give the year of service being worked.
                    ' Example: hired December 2020 with a period ending January 2021 gives 0 + 1 = 1.
                    Dim qAntiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    ' The filter matches the trimmed worker type and the year of service, and only
                    ' the first matching row is read.
                    Dim rPeriodo As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & qAntiguedad & "'")

                    Dim dias_vac As Integer
                    Dim porc_vac As Double


                    D_VACA = 0
                    ' With no matching row, D_VACA stays 0. Then 20A.Total becomes 0 and 21.Cap1
                    ' is set to 0.
                    If rPeriodo.Length > 0 Then
                        dias_vac = rPeriodo(0).Item("dias_vacaciones")
                        porc_vac = rPeriodo(0).Item("porcentaje_prima")
                        D_VACA = dias_vac / 365
                    End If

                    ' Marking 21 as captured changes what p_21_PRIMA_VACACIONAL_ does if it runs
                    ' afterwards on this collection. It takes its captured branch and computes
                    ' Cap1 × SueldoDiario × f_pvaca / 100, instead of dispatching by
                    ' TipoPrimaVacacional.
                    .Item("21").Cap1 = D_VACA
                    .Item("21").Capturado = True

                    .Item("20A").Cap1 = D_VACA
                    ' The accrual base is the DNOM and DPEND totals plus the optional extra day,
                    ' each valued at SueldoDiario.
                    .Item("20A").Total = D_VACA * (.Item("DNOM").Total + .Item("DPEND").Total + dExento_Vac_Doble) * mTRABAJADOR.SueldoDiario
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total

                End With

            Catch ex As Exception
                MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
            End Try
        End Function


        ''' <summary>
        ''' Entry point for the vacation premium (21). A captured value is computed and split here.
        ''' Otherwise the variant is chosen by company key and the TipoPrimaVacacional parameter.
        ''' </summary>
        Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
            Try

                With mCONCEPTOS

                    ' The exempt cap is 15 × UMA_Diario when 21.Exento_UMA is set, and 15 ×
                    ' SalarioMinimoDf otherwise. Example: UMA_Diario 100 gives a cap of 1500. IIf
                    ' evaluates both branch expressions before choosing one.
                    Dim vExento_UMA = CDbl(IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15))

                    If .Item("21").Capturado = True Then

                        ' Cap1 is days × daily wage × the worker's premium percentage, e.g. 12 ×
                        ' 500 × 25 / 100 = 1500. Cap2 is a direct amount. With neither captured,
                        ' the premium is zero.
                        If .Item("21").Cap1 <> 0 Then
                            .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)

                        ElseIf .Item("21").Cap2 <> 0 Then
                            .Item("21").Total = .Item("21").Cap2
                        Else
                            .Item("21").Total = 0
                        End If

                        ' EX21 is reset first, so a zero premium leaves no exempt amount from an
                        ' earlier calculation.
                        .Item("EX21").Total = 0
                        If .Item("21").Total() <> 0 Then

                            ' Below the cap, the whole premium is exempt: Total 1000 against a cap
                            ' of 1500 gives Exento 1000 and Gravado 0. Otherwise Exento is the cap
                            ' and Gravado is the excess: Total 2000 gives Exento 1500 and Gravado
                            ' 500.
                            If vExento_UMA > .Item("21").Total() Then

                                .Item("EX21").Total = .Item("21").Total

                                .Item("PGR1").Total += (.Item("21").Total() - vExento_UMA)

                                .Item("21").Exento = .Item("21").Total()
                                .Item("21").Gravado = .Item("21").Total() - .Item("21").Exento

                            Else
                                .Item("EX21").Total = vExento_UMA

                                .Item("21").Exento = vExento_UMA
                                .Item("21").Gravado = .Item("21").Total() - .Item("21").Exento
                            End If
                        End If
                    Else
                        ' Company key "003" with factor category "C" always uses the anniversary
                        ' calculation, whatever TipoPrimaVacacional says. Other "003" workers get
                        ' no premium from this routine.
                        If mTRABAJADOR.ClaveCompania.Trim() = "003" And mTRABAJADOR.CategoriaFactor.Trim() = "C" Then
                            p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                        End If

                        If mTRABAJADOR.ClaveCompania.Trim() <> "003" Then
                            ' For other companies, the parameter picks the variant: "P"
                            ' proportional, "A" anniversary, "C" captured. Any other value leaves
                            ' 21 untouched.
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

            Catch ex As Exception

                MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)

            End Try
        End Function

        ''' <summary>
        ''' Proportional premium: the premium percentage is applied to whatever concepts 20 and 20A
        ''' hold when this runs, so those must be computed first in the period. The amount is then
        ''' split against the exempt cap, net of the exemption already accumulated in the year's
        ''' EX21 when an annual collection is given.
        ''' </summary>
        Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
            Try

                With mCONCEPTOS

                    Dim sExento As Double
                    Dim vExento_UMA = CDbl(IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15))

                    If .Item("21").Capturado = True Then

                        If .Item("21").Cap1 <> 0 Then
                            .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                        ElseIf .Item("21").Cap2 <> 0 Then
                            .Item("21").Total = .Item("21").Cap2
                        ' Cap3 is read as a percentage of the combined 20 + 20A vacation amounts.
                        ElseIf .Item("21").Cap3 <> 0 Then
                            .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                        Else
                            .Item("21").Total = 0
                        End If
                    Else
                        ' Example: 20 = 3000, 20A = 263.01 and f_pvaca = 25 give Total ≈ 815.75.
                        ' Cap1 records the combined Cap1 values of both concepts.
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                        .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                    End If

                    ' With an annual collection, the cap applies per year. What remains is the cap
                    ' minus EX21's AcumuladoAnual, except in the year's first period, where the
                    ' full cap is available.
                    If mCONCEPTOSANUALES IsNot Nothing Then
                        Dim item As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")


                        If mPERIODO.IsAnioInicio() = True Then
                            sExento = vExento_UMA
                        Else
                            ' When the two numbers have the same text form, nothing remains of the
                            ' cap.
                            If vExento_UMA.ToString = item.AcumuladoAnual.ToString Then
                                sExento = 0
                            Else
                                ' Example: a cap of 1500 with 1200 already exempt leaves 300.
                                sExento = vExento_UMA - item.AcumuladoAnual
                            End If
                        End If



                        ' Clamping keeps an accumulation above the cap from producing a negative
                        ' exemption.
                        If sExento < 0 Then
                            sExento = 0
                        End If

                        ' Continuing the example, 300 remaining against a premium of 815.75 takes
                        ' the ElseIf branch, giving Exento 300 and Gravado 515.75. A remaining
                        ' 1000 would exempt the whole 815.75.
                        If sExento > .Item("21").Total() Then

                            .Item("EX21").Total = .Item("21").Total 'proporcional completa exenta
                            .Item("21").Exento = .Item("21").Total()
                            .Item("21").Gravado = .Item("21").Total() - .Item("21").Exento

                        ElseIf sExento > 0 Then

                            .Item("EX21").Total = sExento
                            .Item("21").Exento = sExento
                            .Item("21").Gravado = .Item("21").Total() - .Item("21").Exento

                        Else

                            .Item("EX21").Total = 0
                            .Item("21").Exento = 0
                            .Item("21").Gravado = .Item("21").Total() - .Item("21").Exento

                        End If

                    Else

                        ' Without annual data, the full per-period cap applies. A zero premium
                        ' falls into the Else branch.
                        If vExento_UMA > .Item("21").Total() And .Item("21").Total() > 0 Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("PGR1").Total += (.Item("21").Total() - vExento_UMA)
                            .Item("21").Exento = .Item("21").Total()
                            .Item("21").Gravado = .Item("21").Total() - .Item("21").Exento

                        Else
                            .Item("EX21").Total = vExento_UMA
                            .Item("21").Exento = vExento_UMA
                            .Item("21").Gravado = .Item("21").Total() - .Item("21").Exento

                        End If

                    End If

                    ' EXEN accumulates on every call, so running this routine twice for the same
                    ' period adds the exempt amount twice.
                    .Item("EXEN").Total += .Item("EX21").Total


                End With

            Catch ex As Exception

                MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)

            End Try
        End Function

        ''' <summary>
        ''' Anniversary premium: the full premium (f_vaca days × SueldoDiario × f_pvaca / 100) is
        ''' paid only in the window that contains the worker's anniversary in the fiscal year. It is
        ''' then split against the exempt cap like the proportional variant. Company "003" with
        ''' category "S" is passed to the proportional routine instead.
        ''' </summary>
        Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim v_f_pvaca As Integer = 0
                Dim v_f_vaca As Integer = 0
                Dim sExento As Double
                Dim vExento_UMA As Double
                Dim FechaPagoAniviversario As Date
                Dim v_f_pvaca_ini As Date
                Dim v_f_pvaca_fin As Date
                Dim Fecha_Pago_Aniviversario As String
                Dim bExisteVacacionesAcumuladas As Boolean = False

                With mCONCEPTOS
                    If mTRABAJADOR.ClaveCompania.Trim() = "003" And mTRABAJADOR.CategoriaFactor = "S" Then
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    Else

                        vExento_UMA = CDbl(IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15))
                        ' FechaIngreso is used unless it holds the default Date value, in which
                        ' case FechaAlta is used.
                        FechaPagoAniviversario = CDate(IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso))
                        ' A hire date of 29 February becomes 28 February when the period's year is
                        ' not a leap year, so the anniversary text below still parses. This shifts
                        ' the hire date used in the window test by one day.
                        If mPERIODO.IsBisiesto = False And FechaPagoAniviversario.Day.ToString() = "29" And FechaPagoAniviversario.Month.ToString() = "2" Then
                            FechaPagoAniviversario = FechaPagoAniviversario.AddDays(-1)
                        End If

                        ' This is the anniversary within the fiscal year, written as
                        ' day/month/year text. CDate later parses it with the current culture, so
                        ' day-first order is assumed.
                        Fecha_Pago_Aniviversario = FechaPagoAniviversario.Day.ToString() & "/" & FechaPagoAniviversario.Month.ToString() & "/" & mPERIODO.Ejercicio.ToString().Trim()

                        ' Frequency "PA" uses the period's own dates as the window and always
                        ' allows payment.
                        If gPARAMS02.Frecuencia_PrimaVac.Trim() = "PA" Then
                            v_f_pvaca_ini = mPERIODO.FechaInicial
                            v_f_pvaca_fin = mPERIODO.FechaFinal
                            bExisteVacacionesAcumuladas = True
                        End If


                        ' "IM" and "FM" use the whole accumulation month as the window, built from
                        ' text. Payment is allowed only in the month's first period for "IM" or
                        ' its last period for "FM". Any other frequency leaves
                        ' bExisteVacacionesAcumuladas False, so no premium is set.
                        If gPARAMS02.Frecuencia_PrimaVac.Trim() = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim() = "FM" Then

                            v_f_pvaca_ini = "1/" & CStr(mPERIODO.MesAcumula) & "/" & CStr(mPERIODO.Ejercicio)
                            v_f_pvaca_fin = CStr(mPERIODO.Dias_Mes) & "/" & CStr(mPERIODO.MesAcumula) & "/" & CStr(mPERIODO.Ejercicio)

                            If mPERIODO.IsMesInicio() = True And gPARAMS02.Frecuencia_PrimaVac.Trim() = "IM" Then
                                bExisteVacacionesAcumuladas = True
                            End If

                            If mPERIODO.IsMesFin() = True And gPARAMS02.Frecuencia_PrimaVac.Trim() = "FM" Then
                                bExisteVacacionesAcumuladas = True
                            End If

                        End If

                        v_f_vaca = mTRABAJADOR.f_vaca
                        v_f_pvaca = mTRABAJADOR.f_pvaca


                        '---------------------------------------------------------------------------------'11/OCT/2018'
                        'FechaPagoAniviversario es menor al primer dia del mes primer parametro enviado 
                        'La fecha del ultimo dia del mes es mayor o igual que la fecha de aniversario 
                        If bExisteVacacionesAcumuladas = True And FechaPagoAniviversario < v_f_pvaca_ini And v_f_pvaca_ini <= CDate(Fecha_Pago_Aniviversario) And v_f_pvaca_fin >= CDate(Fecha_Pago_Aniviversario) Then

                            '------- Aliado de meses antes del mes de aniviversario----------'
                            Dim dias_meses_antes As Double = Decimal.Truncate(DateDiff(Microsoft.VisualBasic.DateInterval.Day, FechaPagoAniviversario, mPERIODO.FechaInicial.AddMonths(-2)) / 365)
                            '-----------------------------------------------------------'

                            .Item("21").Total = v_f_vaca * mTRABAJADOR.SueldoDiario * (v_f_pvaca / 100)
                            ' Payment requires the hire date to fall before the window start and
                            ' the anniversary to fall inside the window. Example: hire day 10 of
                            ' month 3, frequency "FM" and MesAcumula 3 give a window of days 1–31
                            ' of that month. The anniversary falls inside it, so 12 × 500 × 25 /
                            ' 100 = 1500 is paid and Cap1 records 12.
                            .Item("21").Cap1 = v_f_vaca


                            ' For company "009", the total is replaced by one 365th of it (kept in
                            ' Cap3) multiplied by the DiasPago count.
                            If mTRABAJADOR.ClaveCompania.Trim() = "009" Then

                                .Item("21").Cap3 = .Item("21").Total / 365
                                Dim DiasPago As Integer = (DateDiff(Microsoft.VisualBasic.DateInterval.Day, CDate("16/01/2014"), CDate(FechaPagoAniviversario.Day.ToString() & "/" & FechaPagoAniviversario.Month.ToString() & "/" & System.DateTime.Now.Year), Microsoft.VisualBasic.FirstDayOfWeek.Sunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1) And (mPERIODO.FechaFinal >= CDate(FechaPagoAniviversario.Day.ToString() & "/" & FechaPagoAniviversario.Month.ToString() & "/" & System.DateTime.Now.Year)))
                                .Item("21").Total = .Item("21").Cap3 * DiasPago

                            End If

                            ' The annual-cap split is the same as in the proportional routine,
                            ' except that the text forms are trimmed before comparing.
                            If mCONCEPTOSANUALES IsNot Nothing Then
                                Dim item As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")

                                If mPERIODO.IsAnioInicio() = True Then
                                    sExento = vExento_UMA
                                Else
                                    If vExento_UMA.ToString().Trim() = item.AcumuladoAnual.ToString().Trim() Then
                                        sExento = 0
                                    Else
                                        sExento = vExento_UMA - item.AcumuladoAnual
                                    End If
                                End If

                                If sExento < 0 Then
                                    sExento = 0
                                End If

                                If sExento > .Item("21").Total() Then
                                    .Item("EX21").Total = .Item("21").Total()
                                    .Item("21").Exento = .Item("21").Total()
                                    .Item("21").Gravado = .Item("21").Total() - .Item("21").Exento
                                ElseIf sExento > 0 Then
                                    .Item("EX21").Total = sExento
                                    .Item("21").Exento = sExento
                                    .Item("21").Gravado = .Item("21").Total() - .Item("21").Exento
                                ElseIf sExento = 0 Then
                                    .Item("EX21").Total = 0
                                    .Item("21").Exento = 0
                                    .Item("21").Gravado = .Item("21").Total() - .Item("21").Exento
                                End If

                            Else
                                ' Without annual data, the per-period cap applies, and only the
                                ' taxable excess above it is added to PGR1. Example: Total 2000
                                ' against a cap of 1500 adds 500.
                                If vExento_UMA < .Item("21").Total() Then
                                    .Item("EX21").Total = vExento_UMA
                                    .Item("PGR1").Total += (.Item("21").Total() - vExento_UMA)
                                    .Item("21").Exento = vExento_UMA
                                    .Item("21").Gravado = .Item("21").Total() - .Item("21").Exento

                                Else
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total()
                                    .Item("21").Gravado = .Item("21").Total() - .Item("21").Exento
                                End If

                            End If

                        End If

                        ' EX21, as it stands after the branches above, is added to the EXEN
                        ' accumulator.
                        .Item("EXEN").Total += .Item("EX21").Total()

                    End If

                End With

            Catch ex As Exception
                MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Captured premium: the values captured on 21 (days in Cap1, or an amount in Cap3) are
        ''' split against the exempt cap like the proportional routine. Here no text-equality
        ''' shortcut is used for the remaining cap. If 21 is not captured, its existing Total is
        ''' split as it is.
        ''' </summary>
        Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
            Try

                With mCONCEPTOS

                    Dim vExento_UMA = CDbl(IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15))

                    If .Item("21").Capturado Then
                        If .Item("21").Cap1 <> 0 Then
                            .Item("21").Cap2 = mTRABAJADOR.f_pvaca 'Le pasamos el % prima en cap2 para el reporte de RCO.
                            ' Example: Cap1 = 10 days with SueldoDiario 500 and f_pvaca 25 gives
                            ' 10 × 500 × 25 / 100 = 1250.
                            .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                        Else
                            .Item("21").Total = .Item("21").Cap3
                        End If
                    End If

                    If mCONCEPTOSANUALES IsNot Nothing Then
                        Dim item As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")

                        Dim sExentoRestante As Double

                        If mPERIODO.IsAnioInicio Then
                            sExentoRestante = vExento_UMA
                        Else
                            ' Example: a cap of 1500 with 1600 already exempt gives −100, which
                            ' the clamp below turns into 0, so the whole premium is taxable.
                            sExentoRestante = vExento_UMA - item.AcumuladoAnual
                        End If

                        If sExentoRestante < 0 Then
                            sExentoRestante = 0
                        End If

                        If sExentoRestante > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total()
                            .Item("21").Exento = .Item("21").Total()
                            .Item("21").Gravado = .Item("21").Total() - .Item("21").Exento
                        ElseIf sExentoRestante > 0 Then
                            .Item("EX21").Total = sExentoRestante
                            .Item("21").Exento = sExentoRestante
                            .Item("21").Gravado = .Item("21").Total() - .Item("21").Exento
                        Else
                            .Item("EX21").Total = 0
                            .Item("21").Exento = 0
                            .Item("21").Gravado = .Item("21").Total() - .Item("21").Exento
                        End If
                    Else

                        ' Without annual data, a premium below the per-period cap is fully exempt.
                        ' Otherwise the cap is recorded as exempt and the rest as taxable.
                        If vExento_UMA > .Item("21").Total() And .Item("21").Total() > 0 Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("PGR1").Total += (.Item("21").Total() - vExento_UMA)
                            .Item("21").Exento = .Item("21").Total()
                            .Item("21").Gravado = .Item("21").Total() - .Item("21").Exento
                        Else
                            .Item("EX21").Total = vExento_UMA
                            .Item("21").Exento = vExento_UMA
                            .Item("21").Gravado = .Item("21").Total() - .Item("21").Exento
                        End If

                    End If

                    .Item("EXEN").Total += .Item("EX21").Total

                End With

            Catch ex As Exception

                MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)

            End Try
        End Function

#Region ""


        ''' <summary>
        ''' Previous-year vacation premium (21A): a captured Cap1 amount becomes the total. Without
        ''' a capture, the existing Total is used. Either way it is fully taxable and added to PGR1.
        ''' </summary>
        Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
#End Region


        ''' <summary>
        ''' Concept 22 takes the first nonzero of Cap1, Cap2 and Cap3, in that order, without
        ''' checking Capturado. Example: Cap1 0 and Cap2 400 give 400. If all three are zero, the
        ''' earlier Total stays. It is fully taxable and added to PGR1.
        ''' </summary>
        Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
        ''' Concept 23 uses a captured Cap1 as its total. It is fully taxable and added to PGR1 even
        ''' when not captured.
        ''' </summary>
        Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
        ''' Concept 24 stores the captured Cap1 as a negative total, so Cap1 250 gives −250 and
        ''' Gravado −250. Unlike its neighbours, it is not added to PGR1.
        ''' </summary>
        Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
        ''' Concept 25 uses the same first-nonzero rule over Cap1, Cap2 and Cap3 as concept 22. It
        ''' is fully taxable and added to PGR1.
        ''' </summary>
        Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
        ''' Concept 27 prorates a captured periodic amount over the days counted as worked in the
        ''' period.
        ''' </summary>
        Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS

                    Dim Dias_Mes As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    Dim DiasTrab As Double

                    ' Worked days are DVIG + DVAC + SEPD + DPEND minus the DIASF, DIASP and DIASS
                    ' totals. Example: 15 + 0 + 0 + 0 − 0 = 15.
                    DiasTrab = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                    DiasTrab = DiasTrab - (.Item("DIASF").Total + .Item("DIASP").Total + .Item("DIASS").Total)


                    If .Item("27").Capturado = True Then

                        ' The divisor depends on the worker: 30 for company "008", 15 for factor
                        ' category "C", and the actual month length otherwise. Example: Cap1 3000,
                        ' a 31-day month and 15 days worked give 3000 / 31 × 15 ≈ 1451.61.
                        If mTRABAJADOR.ClaveCompania.Trim() = "008" Then
                            .Item("27").Total = (.Item("27").Cap1 / 30) * DiasTrab
                        ElseIf mTRABAJADOR.CategoriaFactor.Trim() = "C" Then
                            .Item("27").Total = (.Item("27").Cap1 / 15) * DiasTrab
                        Else
                            .Item("27").Total = (.Item("27").Cap1 / Dias_Mes) * DiasTrab
                        End If

                    End If

                    ' This addition to PGR1 happens even when 27 is not captured, using whatever
                    ' Total already holds.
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
