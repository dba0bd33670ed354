' Computes payroll concepts 20 through 27 (vacation pay, vacation premium and several fully taxed
' bonuses) for one worker and period. Every method reads and writes entries of the concept
' collection by code string, and leaves its results there instead of returning them. Inputs are
' the captured flags and values (Capturado, Cap1 to Cap3) plus worker and global parameters;
' outputs are Total, Exento and Gravado, with running sums kept in "PGR1" and, for the vacation
' premium, "EXEN". p_21_PRIMA_VACACIONAL_ hands off to a proportional, anniversary or captured
' variant, and the proportional one reads the totals of 20 and 20A, so those must run first. Any
' exception is shown in a message box and the method stops, leaving whatever it had already
' written.
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_COMMON_LOGIC
Imports LORVAVEX.ESPIRIT.MOD_COMMON_TOOLS


Partial Public Class CLS_CRYSTAL_MELTANIA_507
    Implements I_FORMULARIO

    ''' <summary>
    ''' Captured with Cap1 set: Cap1 is a day count times SueldoDiario (6 days at 300 gives 1800).
    ''' Captured without Cap1: Cap2 is taken as the amount. Not captured: the days come from the
    ''' total of "DVAC". The whole amount is taxed.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                If .Item("20").Capturado Then
                    If .Item("20").Cap1 <> 0 Then
                        .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                        ' Copies the captured days into "DVAC".Cap1 so that concept holds the same
                        ' day count the pay used.
                        .Item("DVAC").Cap1 = .Item("20").Cap1
                    Else
                        .Item("20").Total = .Item("20").Cap2
                    End If
                Else
                    ' When not captured and "DVAC" has no positive total, Total keeps whatever
                    ' value it already held.
                    If .Item("DVAC").Total > 0 Then
                        .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                        .Item("20").Cap1 = .Item("DVAC").Total
                    End If
                End If
                ' Adds to PGR1 on every call, even when Total is zero, so running this twice for
                ' the same period counts the amount twice.
                .Item("PGR1").Total += .Item("20").Total
                .Item("20").Exento = 0
                .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
            Catch ex As Exception
                MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
                Exit Function
            End Try
        End With
    End Function


    ''' <summary>
    ''' Pays a proportional vacation share. The factor is dias_vacaciones/365 from the integration
    ''' row for the worker type and year of service. It is applied to paid days times the daily
    ''' wage: 12 days gives 0.032877, and with DNOM 15, DPEND 0 and daily wage 300 the total is
    ''' about 147.95.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                Dim vDiasdelMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim vDiasVaca As Integer = 0
                ' One extra day is added only when all five tests hold: a 31-day month, a period
                ' category starting with "Q", a month-end period, a worker type starting with "C",
                ' and PagoConfianza on.
                If vDiasdelMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And
                    Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                    vDiasVaca = 1
                End If
                ' DateDiff by year counts calendar-year boundaries, not full anniversaries, and
                ' the +1 makes it the current year of service. For example, hired in December and
                ' the period ending the next January gives 1 + 1 = 2.
                Dim vAntiguedad As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim vDB() As System.Data.DataRow
                vDB = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & vAntiguedad & "'")
                ' if the select returns something then get diasvacaciones,"prima vacacional" 
                Dim vPrimaVacacional As Double = 0
                ' Only the first matching row is used. With no match the factor stays 0, so 20A
                ' totals 0 and 21.Cap1 is set to 0.
                If vDB.Length > 0 Then
                    Dim vDiasVacaciones As Integer = CInt(vDB(0).Item("dias_vacaciones"))
                    Dim vPORCENTAJE_PRIMA As Double = CDbl(vDB(0).Item("porcentaje_prima"))
                    vPrimaVacacional = vDiasVacaciones / 365
                End If
                ' Marks 21 as captured with the factor in Cap1. If this runs before
                ' p_21_PRIMA_VACACIONAL_, that method takes its captured branch and multiplies
                ' this fraction by the daily wage and the f_pvaca percentage.
                mCONCEPTOS.Item("21").Cap1 = vPrimaVacacional
                mCONCEPTOS.Item("21").Capturado = True
                .Item("20A").Cap1 = vPrimaVacacional
                .Item("20A").Total = vPrimaVacacional * (.Item("DNOM").Total + .Item("DPEND").Total + vDiasVaca) * mTRABAJADOR.SueldoDiario

                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total
            Catch ex As Exception
                MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
                Exit Function
            End Try
        End With
    End Function

    ''' <summary>
    ''' Splits the vacation premium into exempt and taxed parts. The exempt cap is 15 times the
    ''' daily UMA or the daily minimum wage, chosen by Exento_UMA; a UMA of 100 gives a cap of 1500.
    ''' Captured values are handled here, and uncaptured ones go to a variant.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        With mCONCEPTOS
            Try
                ' IIf evaluates both products before choosing, so both parameters must be
                ' readable.
                Dim AussemExentoXAnio As Double = CDbl(IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15))

                ' The captured path ignores annual accumulation, and it does not add EX21 to
                ' "EXEN" as the variants do.
                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    Else
                        .Item("21").Total = 0
                    End If
                    .Item("EX21").Total = 0
                    If .Item("21").Total <> 0 Then
                        ' With total 1000 and cap 1500: EX21 and Exento become 1000, Gravado 0,
                        ' and PGR1 receives 1000 - 1500 = -500. With total 2000: Exento is 1500,
                        ' Gravado 500, and PGR1 is untouched.
                        If AussemExentoXAnio > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("PGR1").Total += .Item("21").Total - AussemExentoXAnio
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = AussemExentoXAnio
                            .Item("21").Exento = AussemExentoXAnio
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                Else

                    ' Company "003" is decided here. Category "C" goes to the anniversary variant,
                    ' and every "003" worker then returns before the TipoPrimaVacacional switch is
                    ' reached.
                    If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    End If

                    If mTRABAJADOR.ClaveCompania.Trim = "003" Then
                        Exit Function
                    End If

                    ' Any TipoPrimaVacacional other than "P", "A" or "C" computes nothing.
                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                        Call p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Pays the premium as f_pvaca percent of the 20 and 20A vacation totals, unless captured
    ''' values override it. The exempt part is then limited by what remains of the annual cap. For
    ''' example, 1800 + 0 at 25 percent gives 450.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim vN1 As Double
        Dim vCONCEPTOANUAL As CLS_CONCEPTO

        With mCONCEPTOS
            Try
                Dim AussemExentoXAnio As Double = CDbl(IIf(mCONCEPTOS.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15))

                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    ElseIf .Item("21").Cap3 <> 0 Then
                        ' Cap3 is a percentage applied to the combined vacation totals; 20 percent
                        ' of 1800 gives 360.
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                    Else
                        .Item("21").Total = 0
                    End If
                Else
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                    ' Records the sum of the two Cap1 values beside the computed total.
                    .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                End If

                ' With annual data, the remaining cap is the full cap in the year's first period,
                ' and otherwise the cap minus the accumulated EX21. A cap of 1500 with 1200
                ' accumulated leaves 300, so a 450 total gives Exento 300 and Gravado 150.
                If Not mCONCEPTOSANUALES Is Nothing Then
                    vCONCEPTOANUAL = mCONCEPTOSANUALES.Item("EX21")
                    If mPERIODO.IsAnioInicio Then
                        vN1 = AussemExentoXAnio
                    Else
                        ' Equal values, compared by their string forms, give exactly zero.
                        ' Otherwise the difference is taken, and a negative result is clamped to 0
                        ' below.
                        If AussemExentoXAnio.ToString = vCONCEPTOANUAL.AcumuladoAnual.ToString Then
                            vN1 = 0
                        Else
                            vN1 = AussemExentoXAnio - vCONCEPTOANUAL.AcumuladoAnual
                        End If
                    End If
                    If vN1 < 0 Then vN1 = 0

                    ' There are three outcomes: the whole total is exempt, part of it up to the
                    ' remaining cap is exempt, or none of it is exempt once the cap is used up.
                    If (vN1 > .Item("21").Total) Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    ElseIf vN1 > 0 Then
                        .Item("EX21").Total = vN1
                        .Item("21").Exento = vN1
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = 0
                        .Item("21").Exento = 0
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If

                Else

                    ' Without annual data the full cap is used, with the same PGR1 adjustment as
                    ' the captured path of p_21_PRIMA_VACACIONAL_.
                    If AussemExentoXAnio > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("PGR1").Total += .Item("21").Total - AussemExentoXAnio
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                    Else
                        .Item("EX21").Total = AussemExentoXAnio
                        .Item("21").Exento = AussemExentoXAnio
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If

                End If
                ' Every branch above sets EX21.Total, so each call adds the current exempt part to
                ' EXEN.
                .Item("EXEN").Total += .Item("EX21").Total
            Catch ex As Exception
                MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
            End Try
        End With

    End Function


    ''' <summary>
    ''' Pays f_vaca days at f_pvaca percent when this exercise year's anniversary of hire falls
    ''' inside the application window. The window is chosen by Frecuencia_PrimaVac. Company "003"
    ''' workers with category "S" are sent to the proportional variant instead.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim vDiasAntiguedad As Integer = 0
        Dim vDiasVacacionesAniversario As Integer = 0
        Dim vExentoNetoANUAL As Double
        Dim vFechaIngreso As Date
        Dim vCONCEPTOANUAL As CLS_CONCEPTO
        Dim vFechaFinAnio As String
        Dim vDiasBimestre As Integer

        Dim vFechaAniversario As Date
        Dim vFechaAplica21 As Date
        Dim vFechaFinAplica21 As Date

        Dim vAplica21 As Boolean = False


        With mCONCEPTOS
            Try

                If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor = "S" Then
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    Exit Function
                End If


                ' Same 15-times-daily exempt cap as the other premium methods.
                Dim AuxCalculoImssManual As Double = CDbl(IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15))


                ' An unset FechaIngreso (Date.MinValue) falls back to FechaAlta.
                vFechaIngreso = IIf(mTRABAJADOR.FechaIngreso = Date.MinValue, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)

                ' In a non-leap period year, a 29 February hire date is moved to the 28th so the
                ' anniversary string built below is a valid date.
                If Not mPERIODO.IsBisiesto And vFechaIngreso.Day.ToString = "29" And vFechaIngreso.Month.ToString = "2" Then
                    vFechaIngreso = vFechaIngreso.AddDays(-1)
                End If

                ' Built as day/month/year text; CDate reads it with the current culture, so the
                ' comparison relies on a day-first date format.
                vFechaFinAnio = vFechaIngreso.Day.ToString & "/" & vFechaIngreso.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim

                ' "PA" uses the period's own dates and always applies.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                    vFechaAplica21 = mPERIODO.FechaInicial
                    vFechaFinAplica21 = mPERIODO.FechaFinal
                    vAplica21 = True
                End If

                ' "IM" and "FM" use the whole accumulation month as the window. They apply only in
                ' the month's first period ("IM") or its last period ("FM"). Any other setting
                ' leaves vAplica21 False, so no premium is computed.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    vFechaAplica21 = "1/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                    vFechaFinAplica21 = mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                    If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                        vAplica21 = True
                    End If
                    If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        vAplica21 = True
                    End If
                End If

                vDiasVacacionesAniversario = mTRABAJADOR.f_vaca
                ' Held as an Integer, so any fractional percentage is rounded.
                Dim vPorcentajeAniversario As Integer = mTRABAJADOR.f_pvaca

                ' Applies only if hire precedes the window and the anniversary lies within it. For
                ' example, hire on day 10 of month 3 with an "FM" window covering month 3 of the
                ' exercise year qualifies in that month's last period.
                If vAplica21 And vFechaIngreso < vFechaAplica21 And vFechaAplica21 <= CDate(vFechaFinAnio) And vFechaFinAplica21 >= CDate(vFechaFinAnio) Then

                    vDiasAntiguedad = Math.Truncate(DateDiff(DateInterval.Day, vFechaIngreso, mPERIODO.FechaInicial.AddMonths(-2)) / 365)
                    ' 12 days at a daily wage of 300 and 25 percent gives 900.
                    .Item("21").Total = vDiasVacacionesAniversario * mTRABAJADOR.SueldoDiario * (vPorcentajeAniversario / 100)
                    .Item("21").Cap1 = vDiasVacacionesAniversario


                    ' Company "009" re-scales the premium: Cap3 is the annual amount per day,
                    ' multiplied by a day count.
                    If mTRABAJADOR.ClaveCompania.Trim = "009" Then
                        .Item("21").Cap3 = .Item("21").Total / 365
                        ' The And here is a bitwise And of a day count and a Boolean. A True
                        ' Boolean converts to -1, so the count passes through unchanged; a False
                        ' one gives 0. The dates use the current calendar year, not Ejercicio.
                        vDiasBimestre = (DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(vFechaIngreso.Day.ToString & "/" & vFechaIngreso.Month.ToString & "/" & DateTime.Now.Year)) And (mPERIODO.FechaFinal >= CDate(vFechaIngreso.Day.ToString & "/" & vFechaIngreso.Month.ToString & "/" & DateTime.Now.Year))) 'toma dias desde la fecha de inicio de la sindicalización hasta la fecha de ingreso siempre y cuando la fecha fin sea mayor o igual a date.now.year/fecha ingreso
                        ' A count of 365 gives back the original total, because Cap3 is Total/365.
                        .Item("21").Total = .Item("21").Cap3 * vDiasBimestre '365 días anualizado
                    End If

                    ' Same remaining-annual-cap logic as the proportional variant; the string
                    ' forms are trimmed before comparing.
                    If Not mCONCEPTOSANUALES Is Nothing Then
                        vCONCEPTOANUAL = mCONCEPTOSANUALES.Item("EX21")
                        If mPERIODO.IsAnioInicio Then
                            vExentoNetoANUAL = AuxCalculoImssManual
                        Else
                            If AuxCalculoImssManual.ToString.Trim = vCONCEPTOANUAL.AcumuladoAnual.ToString.Trim Then
                                vExentoNetoANUAL = 0
                            Else
                                vExentoNetoANUAL = AuxCalculoImssManual - vCONCEPTOANUAL.AcumuladoAnual
                            End If
                        End If

                        If vExentoNetoANUAL < 0 Then vExentoNetoANUAL = 0

                        If vExentoNetoANUAL > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf vExentoNetoANUAL > 0 Then
                            .Item("EX21").Total = vExentoNetoANUAL
                            .Item("21").Exento = vExentoNetoANUAL
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf vExentoNetoANUAL = 0 Then ' si exento llega a 0 es POR qué excede el tope anual, todo es gravado
                            .Item("EX21").Total = 0
                            .Item("21").Exento = 0
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If

                    Else

                        ' Here the excess over the cap is added to PGR1: a 2000 total with a 1500
                        ' cap adds 500 to PGR1, with Exento 1500 and Gravado 500.
                        If .Item("21").Total > AuxCalculoImssManual Then
                            .Item("EX21").Total = AuxCalculoImssManual
                            .Item("PGR1").Total += .Item("21").Total - AuxCalculoImssManual
                            .Item("21").Exento = AuxCalculoImssManual
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If

                    End If

                End If

                ' Runs even when the premium did not apply this period, adding whatever EX21.Total
                ' currently holds.
                .Item("EXEN").Total += .Item("EX21").Total

            Catch ex As Exception
                MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
            End Try

        End With

    End Function


    ''' <summary>
    ''' Uses captured values only. Cap1 days are paid at f_pvaca percent, and that percentage is
    ''' stored in Cap2 for reference; otherwise Cap3 is the amount. When not captured, Total keeps
    ''' its prior value. The exempt split then follows the remaining annual cap.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim vN1 As Double
        Dim vCONCEPTOANUAL As CLS_CONCEPTO

        With mCONCEPTOS
            Try
                Dim AussemExentoXAnio As Double = CDbl(IIf(mCONCEPTOS.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15))

                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                        ' 10 days at a daily wage of 300 and 25 percent gives 750.
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                    Else
                        .Item("21").Total = .Item("21").Cap3
                    End If
                End If

                If Not mCONCEPTOSANUALES Is Nothing Then
                    vCONCEPTOANUAL = mCONCEPTOSANUALES.Item("EX21")
                    If mPERIODO.IsAnioInicio Then
                        vN1 = AussemExentoXAnio
                    Else
                        ' Subtracts directly, with no string-equality shortcut; a negative result
                        ' is clamped to 0 on the next line.
                        vN1 = AussemExentoXAnio - vCONCEPTOANUAL.AcumuladoAnual
                    End If
                    If vN1 < 0 Then vN1 = 0

                    If vN1 > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    ElseIf vN1 > 0 Then
                        .Item("EX21").Total = vN1
                        .Item("21").Exento = vN1
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = 0
                        .Item("21").Exento = 0
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                Else
                    ' Without annual data the split matches the proportional variant, including
                    ' PGR1 receiving Total minus the cap when the total is under it.
                    If AussemExentoXAnio > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("PGR1").Total += .Item("21").Total - AussemExentoXAnio
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = AussemExentoXAnio
                        .Item("21").Exento = AussemExentoXAnio
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If
                .Item("EXEN").Total += .Item("EX21").Total

            Catch ex As Exception
                MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
                Exit Function
            End Try

        End With

    End Function

    ''' <summary>
    ''' The previous-year vacation premium is a captured amount in Cap1, fully taxed and added to
    ''' PGR1. When not captured, the existing Total is used.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        With mCONCEPTOS
            Try
                If .Item("21A").Capturado Then
                    .Item("21A").Total = .Item("21A").Cap1
                End If
                .Item("PGR1").Total += .Item("21A").Total
                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento
            Catch ex As Exception
                MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
                Exit Function
            End Try
        End With
    End Function

    ''' <summary>
    ''' Takes the first non-zero of Cap1, Cap2 and Cap3 whether or not the concept is marked
    ''' captured. When all three are zero, Total keeps its prior value and that value is still added
    ''' to PGR1.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try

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
            Catch ex As Exception
                MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
                Exit Function
            End Try
        End With
    End Function

    ''' <summary>
    ''' Captured Cap1 is the amount. It is fully taxed and added to PGR1.
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try

                If .Item("23").Capturado Then
                    .Item("23").Total = .Item("23").Cap1
                End If

                .Item("PGR1").Total += .Item("23").Total
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            Catch ex As Exception
                MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
                Exit Function
            End Try
        End With
    End Function

    ''' <summary>
    ''' A deduction: captured Cap1 is stored negated (500 becomes -500). Unlike the other concepts
    ''' here, it is not added to PGR1.
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                If .Item("24").Capturado Then
                    .Item("24").Total = .Item("24").Cap1 * -1
                End If
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            Catch ex As Exception
                MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
                Exit Function
            End Try
        End With
    End Function


    ''' <summary>
    ''' Same first-non-zero rule as concept 22: all three fields zero keeps the prior Total.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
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
            Catch ex As Exception
                MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
                Exit Function
            End Try
        End With


    End Function

    ''' <summary>
    ''' Prorates a captured amount over payable days. The days are the worked, vacation, SEPD and
    ''' pending days minus the DIASF, DIASP and DIASS absences.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                Dim vDiasdelMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim VDT As Double
                Dim VDA As Double

                VDT = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                VDA = .Item("DIASF").Total + .Item("DIASP").Total + .Item("DIASS").Total

                ' More absence days than payable days make VDT negative, and with it the total.
                VDT = VDT - VDA

                If .Item("27").Capturado Then
                    ' The divisor depends on the worker. Company "008" divides by 30, category "C"
                    ' by 15, and all others by the days in the month of FechaInicial. With Cap1
                    ' 3000 and 15 days: 1500, 3000, or about 1607.14 in a 28-day month.
                    If mTRABAJADOR.ClaveCompania.Trim = "008" Then
                        .Item("27").Total = (.Item("27").Cap1 / 30) * VDT
                    Else
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("27").Total = (.Item("27").Cap1 / 15) * VDT
                        Else
                            .Item("27").Total = (.Item("27").Cap1 / vDiasdelMes) * VDT
                        End If
                    End If
                End If

                ' Fully taxed and added to PGR1 even when not captured, using the Total it already
                ' held.
                .Item("PGR1").Total += .Item("27").Total
                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
            Catch ex As Exception
                MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
                Exit Function
            End Try
        End With


    End Function

End Class
