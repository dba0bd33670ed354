' Computes a worker's payroll earnings for concepts 21 through 29, reading and writing items in a
' CLS_COLLECTION_CONCEPTOS keyed by concept code, where each item carries captured inputs (Cap1,
' Cap2, Cap3, Capturado) and results (Total, Exento, Gravado). Most concepts are fully taxable and
' add their Total to the running "PGR1" item. Concept 21 splits its amount into an exempt part,
' capped at 15 times UMA_Diario or SalarioMinimoDf, and a taxable part, and adds the exempt part
' to "EXEN". Its entry point picks a proportional, anniversary or captured routine from
' gPARAMS02.TipoPrimaVacacional. Every method catches any exception, shows it in a message box
' with the method name, and leaves whatever item updates it had already made.
Option Explicit On
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_TORLERA
    Implements I_FORMULARIO


#Region "PERCEPCIONES"

    ''' <summary>
    ''' Entry point for concept 21: a captured item is priced here with a plain 15-times cap,
    ''' otherwise one of three routines runs, or none when TipoPrimaVacacional is not "P", "A" or
    ''' "C".
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Any failure, such as a missing "21" or "EX21" key, is reported by message box and not
        ' rethrown, so the caller's run continues.
        Try

            With mCONCEPTOS
                Dim TTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim TPERIODO As CLS_PERIODO = mPERIODO
                Dim TPERCEPC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

                ' The exemption cap is 15 days of UMA_Diario when the item's Exento_UMA flag is
                ' set, else 15 days of SalarioMinimoDf; for example, a daily value of 100 gives
                ' 1500.
                Dim EXENTO As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                ' Captured amounts take priority: Cap1 is read as a number of days priced at the
                ' daily salary and the f_pvaca percentage, Cap2 as a direct amount, and with both
                ' zero the total is zero.
                If .Item("21").Capturado Then
                    ' For example, Cap1 = 12, SueldoDiario = 500 and f_pvaca = 25 give 12 * 500 *
                    ' 0.25 = 1500.
                    If .Item("21").Cap1 <> 0.0R Then
                        .Item("21").Total = .Item("21").Cap1 * TTRABAJADOR.SueldoDiario * (TTRABAJADOR.f_pvaca / 100)
                    ElseIf .Item("21").Cap2 <> 0.0R Then
                        .Item("21").Total = .Item("21").Cap2
                    Else
                        .Item("21").Total = 0.0R
                    End If
                    ' EX21 is cleared first so that a zero total leaves no exempt amount from an
                    ' earlier pass.
                    .Item("EX21").Total = 0.0R
                    If .Item("21").Total <> 0.0R Then
                        ' A total under the cap is fully exempt (1000 against 1500 gives exento
                        ' 1000, gravado 0); otherwise the cap is exempt and the rest is taxable
                        ' (2000 gives exento 1500, gravado 500).
                        If EXENTO > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = EXENTO
                            .Item("21").Exento = EXENTO
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                Else
                    ' The three routines read and write the same collection, and the annual
                    ' collection is passed so each can track how much of the yearly cap is already
                    ' used.
                    If (gPARAMS02.TipoPrimaVacacional = "P") Then
                        Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(TTRABAJADOR, TPERIODO, mCONCEPTOS, TPERCEPC)
                    ElseIf (gPARAMS02.TipoPrimaVacacional = "A") Then
                        Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(TTRABAJADOR, TPERIODO, mCONCEPTOS, TPERCEPC)
                    ElseIf (gPARAMS02.TipoPrimaVacacional = "C") Then
                        Call p_21_PRIMA_VACACIONAL_CAPTURADA_(TTRABAJADOR, TPERIODO, mCONCEPTOS, TPERCEPC)
                    End If
                End If
            End With

        Catch ex As Exception
            ' Errors are shown to the user, and the concept keeps whatever values were set before
            ' the failure.
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Proportional routine: the amount is derived from concepts 20 and 20A, so those must already
    ''' be calculated in this run; the exempt part is then limited by what remains of the yearly
    ''' cap. The anniversary routine also calls it for one company and category.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim TTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim TPERIODO As CLS_PERIODO = mPERIODO
                Dim TPERCEPC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                Dim PVACA As CLS_CONCEPTO
                Dim Acumulado_EX21 As Double

                ' Same 15-times cap as the entry point; it is the yearly limit when annual totals
                ' are available.
                Dim EXENTO As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                ' A captured item may also use Cap3 as a percentage of the 20 + 20A totals,
                ' checked only after Cap1 and Cap2 are zero.
                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0.0R Then
                        .Item("21").Total = .Item("21").Cap1 * TTRABAJADOR.SueldoDiario * (TTRABAJADOR.f_pvaca / 100)
                    ElseIf .Item("21").Cap2 <> 0.0R Then
                        .Item("21").Total = .Item("21").Cap2
                    ElseIf .Item("21").Cap3 <> 0.0R Then
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                    Else
                        .Item("21").Total = 0.0R
                    End If
                Else
                    ' Without capture, the amount is a percentage of the 20 and 20A totals; for
                    ' example, 3000 + 0 at f_pvaca = 25 gives 750.
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (TTRABAJADOR.f_pvaca / 100)
                    ' Cap1 records the combined Cap1 of 20 and 20A so the item shows the base it
                    ' was derived from.
                    .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                End If

                ' With annual totals, only the part of the cap not yet used this year can be
                ' exempt; without them, the cap applies to this payment alone.
                If (TPERCEPC IsNot Nothing) Then

                    PVACA = TPERCEPC.Item("EX21")
                    ' In the first period of the year nothing has been used yet, so the whole cap
                    ' is available.
                    If TPERIODO.IsAnioInicio Then
                        Acumulado_EX21 = EXENTO
                    Else
                        ' The two values are compared by their text form; when they render the
                        ' same, the cap counts as fully used and nothing remains.
                        If EXENTO.ToString = PVACA.AcumuladoAnual.ToString Then
                            Acumulado_EX21 = 0.0R
                        Else
                            Acumulado_EX21 = EXENTO - PVACA.AcumuladoAnual
                        End If

                    End If

                    ' Usage above the cap would give a negative remainder; it is clamped to zero
                    ' so it is never subtracted from the payment.
                    If Acumulado_EX21 < 0 Then Acumulado_EX21 = 0.0R
                    ' Example: a cap of 1500 with 1200 already used leaves 300; a payment of 750
                    ' then gets exento 300 and gravado 450, and that 450 is added to PGR1.
                    If Acumulado_EX21 > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    ElseIf Acumulado_EX21 > 0 Then
                        .Item("EX21").Total = Acumulado_EX21
                        .Item("PGR1").Total += .Item("21").Total - Acumulado_EX21
                        .Item("21").Exento = Acumulado_EX21
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = 0.0R
                        .Item("21").Exento = 0.0R
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                Else
                    ' Fallback without annual totals: a positive amount under the cap is fully
                    ' exempt, otherwise the exempt part is the smaller of the cap and the amount.
                    If EXENTO > .Item("21").Total And .Item("21").Total > 0.0R Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("PGR1").Total += .Item("21").Total - EXENTO
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        ' Min also covers a zero or negative total, giving an exempt amount equal
                        ' to that total.
                        .Item("EX21").Total = Min(EXENTO, .Item("21").Total)
                        .Item("21").Exento = .Item("EX21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If
                ' EXEN accumulates exempt amounts across concepts, so this routine must run at
                ' most once per concept per calculation.
                .Item("EXEN").Total += .Item("EX21").Total
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Anniversary routine: the prime is paid only in the period or month that contains the
    ''' worker's anniversary in the fiscal year, using the day count and percentage looked up by
    ''' years of service and worker type.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim FILTROS As DataRow()
        Dim DIAS_VACACIONES, PORCENTAJE_PRIMA As Integer
        Dim Acumulado_EX21, EXENTO, ANIOS As Double
        Dim fecha_aniversario As String
        Dim fec_antg, fec_inic_vac, fec_fin_vac As Date
        Dim dev_prima_vacacional As Boolean
        ' Defaults of zero days and zero percent give a total of zero when no matching row is
        ' found.
        DIAS_VACACIONES = 0
        PORCENTAJE_PRIMA = 0
        dev_prima_vacacional = False
        Try
            With mCONCEPTOS
                Dim TTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim TPERIODO As CLS_PERIODO = mPERIODO
                Dim TPERCEPC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                Dim PVACA As CLS_CONCEPTO

                ' Company "003" with CategoriaFactor "S" is priced proportionally instead, and
                ' that routine adds to EXEN itself.
                If (TTRABAJADOR.ClaveCompania.Trim() = "003" And TTRABAJADOR.CategoriaFactor = "S") Then
                    Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(TTRABAJADOR, TPERIODO, mCONCEPTOS, TPERCEPC)
                Else
                    EXENTO = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                    ' Seniority counts from FechaIngreso, or from FechaAlta when FechaIngreso was
                    ' never set (Date.MinValue).
                    fec_antg = IIf(TTRABAJADOR.FechaIngreso = Date.MinValue, TTRABAJADOR.FechaAlta, TTRABAJADOR.FechaIngreso)

                    ' A 29 February hire date is moved to the 28th in non-leap years so the
                    ' anniversary string below forms a real date.
                    If Not TPERIODO.IsBisiesto And fec_antg.Day.ToString = "29" And fec_antg.Month.ToString = "2" Then
                        fec_antg = fec_antg.AddDays(-1)
                    End If
                    ' The anniversary is built as day/month/year text and parsed with CDate, which
                    ' follows the current culture, so it expects a day-first date format.
                    fecha_aniversario = fec_antg.Day.ToString + "/" + fec_antg.Month.ToString + "/" + TPERIODO.Ejercicio.ToString.Trim()

                    ' "PA" pays inside the current period's own dates, in every period.
                    If gPARAMS02.Frecuencia_PrimaVac.Trim() = "PA" Then
                        fec_inic_vac = TPERIODO.FechaInicial
                        fec_fin_vac = TPERIODO.FechaFinal
                        dev_prima_vacacional = True
                    End If
                    ' "IM" and "FM" use the whole accumulation month as the window but pay only in
                    ' its first or last period respectively; any other setting never pays.
                    If gPARAMS02.Frecuencia_PrimaVac.Trim() = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim() = "FM" Then
                        ' The window runs from day 1 to Dias_Mes of MesAcumula in the fiscal year,
                        ' assigned from text through implicit conversion.
                        fec_inic_vac = "1/" & TPERIODO.MesAcumula & "/" & TPERIODO.Ejercicio
                        fec_fin_vac = TPERIODO.Dias_Mes & "/" & TPERIODO.MesAcumula & "/" & TPERIODO.Ejercicio
                        If TPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim() = "IM" Then
                            dev_prima_vacacional = True
                        End If
                        If TPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim() = "FM" Then
                            dev_prima_vacacional = True
                        End If
                    End If

                    ' Payment needs the paying flag, a hire date before the window, and the
                    ' anniversary falling inside the window, both ends included.
                    If dev_prima_vacacional And fec_antg < fec_inic_vac And fec_inic_vac <= CDate(fecha_aniversario) And fec_fin_vac >= CDate(fecha_aniversario) Then
                        ' Years of service count from the hire date to two months before the
                        ' period start, in 365-day years, truncated, plus one: a hire on 10 March
                        ' 2015 and a period starting 1 March 2024 give 3219 days, 8.82, so 8, so
                        ' year 9 of the table.
                        ANIOS = DateDiff(DateInterval.Day, fec_antg, TPERIODO.FechaInicial.AddMonths(-2)) / 365
                        ANIOS = Decimal.Truncate(ANIOS)
                        ANIOS += 1
                        ' The worker type's single quotes are doubled so the DataTable filter text
                        ' stays well formed; only the first matching row is used.
                        FILTROS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & ANIOS & "'")
                        If FILTROS.Length > 0 Then
                            DIAS_VACACIONES = FILTROS(0)("dias_vacaciones")
                            PORCENTAJE_PRIMA = FILTROS(0)("porcentaje_prima")
                        End If
                        ' Example: 12 days, SueldoDiario 500 and 25 percent give 12 * 500 * 0.25 =
                        ' 1500; Cap1 keeps the day count.
                        .Item("21").Total = (DIAS_VACACIONES * TTRABAJADOR.SueldoDiario) * (PORCENTAJE_PRIMA / 100)
                        .Item("21").Cap1 = DIAS_VACACIONES
                        If (TPERCEPC IsNot Nothing) Then
                            PVACA = TPERCEPC.Item("EX21")

                            ' Same remaining-cap rule as the proportional routine, except no
                            ' taxable excess is added to PGR1 here.
                            If TPERIODO.IsAnioInicio Then
                                Acumulado_EX21 = EXENTO
                            Else
                                If EXENTO.ToString().Trim() = PVACA.AcumuladoAnual.ToString().Trim() Then
                                    Acumulado_EX21 = 0.0R
                                Else
                                    Acumulado_EX21 = EXENTO - PVACA.AcumuladoAnual
                                End If
                            End If

                            If Acumulado_EX21 < 0 Then Acumulado_EX21 = 0.0R
                            ' Exempt is the smaller of the remaining cap and the payment, with
                            ' gravado the difference.
                            If Acumulado_EX21 > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            ElseIf Acumulado_EX21 > 0 Then
                                .Item("EX21").Total = Acumulado_EX21
                                .Item("21").Exento = Acumulado_EX21
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            ElseIf Acumulado_EX21 = 0.0R Then
                                .Item("EX21").Total = 0.0R
                                .Item("21").Exento = 0.0R
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        Else
                            ' Without annual totals, the cap is compared with this payment alone.
                            If EXENTO > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = EXENTO
                                .Item("21").Exento = EXENTO
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If
                    End If
                    ' Runs whether or not the anniversary fell in this period, adding whatever
                    ' EX21 holds at this point.
                    .Item("EXEN").Total += .Item("EX21").Total
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured routine: the amount comes only from captured values, and the exempt part follows
    ''' the remaining yearly cap.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim TTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim TPERIODO As CLS_PERIODO = mPERIODO
                Dim TPERCEPC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                Dim PVACA As CLS_CONCEPTO
                Dim Acumulado_EX21 As Double

                Dim EXENTO As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                ' A nonzero Cap3 counts as captured even when Capturado is false; with neither,
                ' Total is kept as it is.
                If .Item("21").Capturado Or .Item("21").Cap3 <> 0.0R Then
                    ' Cap1 is a day count priced at the daily salary and f_pvaca percentage, and
                    ' that percentage is written to Cap2 for reference; otherwise Cap3 is the
                    ' amount itself.
                    If .Item("21").Cap1 <> 0.0R Then
                        .Item("21").Total = .Item("21").Cap1 * TTRABAJADOR.SueldoDiario * (TTRABAJADOR.f_pvaca / 100)
                        .Item("21").Cap2 = TTRABAJADOR.f_pvaca
                    Else
                        .Item("21").Total = .Item("21").Cap3
                    End If
                End If

                ' The used part of the yearly cap comes from the EX21 item of the annual
                ' collection.
                If (TPERCEPC IsNot Nothing) Then
                    PVACA = TPERCEPC.Item("EX21")
                    If TPERIODO.IsAnioInicio Then
                        Acumulado_EX21 = EXENTO
                    Else
                        ' Here the remainder is a plain subtraction, without the text comparison
                        ' the other routines use.
                        Acumulado_EX21 = EXENTO - PVACA.AcumuladoAnual
                    End If

                    If Acumulado_EX21 < 0 Then Acumulado_EX21 = 0.0R
                    ' The else branch also covers a remainder of zero, when EX21 is zero and the
                    ' whole payment goes to PGR1.
                    If Acumulado_EX21 > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        ' Example: a remainder of 300 on a payment of 750 gives exento 300 and
                        ' adds 450 to PGR1 and to gravado.
                        .Item("EX21").Total = Acumulado_EX21
                        .Item("PGR1").Total += .Item("21").Total - Acumulado_EX21
                        .Item("21").Exento = Acumulado_EX21
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                Else
                    ' Without annual totals, same cap logic as the proportional routine's
                    ' fallback.
                    If EXENTO > .Item("21").Total And .Item("21").Total > 0.0R Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("PGR1").Total += .Item("21").Total - EXENTO
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = Min(EXENTO, .Item("21").Total)
                        .Item("21").Exento = .Item("EX21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If
                ' Adds this concept's exempt part to the EXEN total once per call.
                .Item("EXEN").Total += .Item("EX21").Total
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 21A is fully taxable: a captured Cap1 becomes the total, otherwise the Total already
    ''' on the item is used.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("21A").Capturado Then .Item("21A").Total = .Item("21A").Cap1
                ' PGR1 gathers taxable earnings, so calling this twice in one run would count the
                ' amount twice.
                .Item("PGR1").Total += .Item("21A").Total
                .Item("21A").Exento = 0.0R
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The first nonzero of Cap1, Cap2 and Cap3 becomes the total; with all three zero, the
    ''' existing Total stays.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("22").Cap1 <> 0.0R Then : .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0.0R Then : .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0.0R Then : .Item("22").Total = .Item("22").Cap3
                End If
                ' Entirely taxable: the whole amount goes to PGR1 and to gravado.
                .Item("PGR1").Total += .Item("22").Total
                .Item("22").Exento = 0.0R
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fully taxable amount taken from Cap1 when captured, otherwise the existing Total.
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("23").Capturado Then .Item("23").Total = .Item("23").Cap1
                .Item("PGR1").Total += .Item("23").Total
                .Item("23").Exento = 0.0R
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-nonzero choice among Cap1, Cap2 and Cap3 as concept 22, with no exempt part.
    ''' </summary>
    Public Function p_24_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("24").Cap1 <> 0.0R Then : .Item("24").Total = .Item("24").Cap1
                ElseIf .Item("24").Cap2 <> 0.0R Then : .Item("24").Total = .Item("24").Cap2
                ElseIf .Item("24").Cap3 <> 0.0R Then : .Item("24").Total = .Item("24").Cap3
                End If
                .Item("PGR1").Total += .Item("24").Total
                .Item("24").Exento = 0.0R
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_FONDO_FIJO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-nonzero rule, with the whole amount taxable and added to PGR1.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("25").Cap1 <> 0.0R Then : .Item("25").Total = .Item("25").Cap1
                ElseIf .Item("25").Cap2 <> 0.0R Then : .Item("25").Total = .Item("25").Cap2
                ElseIf .Item("25").Cap3 <> 0.0R Then : .Item("25").Total = .Item("25").Cap3
                End If
                .Item("PGR1").Total += .Item("25").Total
                .Item("25").Exento = 0.0R
                .Item("25").Gravado = .Item("25").Total - .Item("25").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 27 prorates a captured monthly amount by the days to pay in this period.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim TPERIODO As CLS_PERIODO = mPERIODO
                Dim TTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim DIAS_PAGAR As Double
                Dim Mes_Cal As Integer

                ' Days in the calendar month of the period start, such as 29 for February 2024,
                ' used as the default divisor.
                Mes_Cal = Date.DaysInMonth(Year(TPERIODO.FechaInicial), Month(TPERIODO.FechaInicial))
                ' Days to pay are the DVIG, DVAC, SEPD and DPEND day totals minus the DIASF, DIASP
                ' and DIASS totals; for example, 15 - 1 = 14.
                DIAS_PAGAR = (.Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total) - _
                             (.Item("DIASF").Total + .Item("DIASP").Total + .Item("DIASS").Total)
                ' When not captured, the Total already on the item is used as is.
                If .Item("27").Capturado Then
                    ' Company "008" divides by 30, category "C" by 15, and others by the real
                    ' month length; for example, Cap1 3000 / 30 * 14 = 1400.
                    If TTRABAJADOR.ClaveCompania.Trim() = "008" Then
                        .Item("27").Total = (.Item("27").Cap1 / 30) * DIAS_PAGAR
                    ElseIf (TTRABAJADOR.CategoriaFactor.Trim() = "C") Then
                        .Item("27").Total = (.Item("27").Cap1 / 15) * DIAS_PAGAR
                    Else
                        .Item("27").Total = (.Item("27").Cap1 / Mes_Cal) * DIAS_PAGAR
                    End If
                End If
                ' The prorated amount is fully taxable.
                .Item("PGR1").Total += .Item("27").Total
                .Item("27").Exento = 0.0R
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fully taxable amount taken from Cap1 when captured, otherwise the existing Total.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("27B").Capturado Then .Item("27B").Total = .Item("27B").Cap1
                .Item("PGR1").Total += .Item("27B").Total
                .Item("27B").Exento = 0.0R
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The total is reset first, so when the item is not captured this concept pays zero.
    ''' </summary>
    Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("27D").Total = 0.0R
                '-------------- CALCULO DE LA PERCEPCION
                If .Item("27D").Capturado Then .Item("27D").Total = .Item("27D").Cap1

                '------------------------------------------------------------------------
                .Item("PGR1").Total += .Item("27D").Total
                .Item("27D").Exento = 0.0R
                .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Reset to zero, then the captured Cap1 if any, all of it taxable and added to PGR1.
    ''' </summary>
    Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("27E").Total = 0.0R
                '-------------- CALCULO DE LA PERCEPCION
                If .Item("27E").Capturado Then .Item("27E").Total = .Item("27E").Cap1

                '------------------------------------------------------------------------
                .Item("PGR1").Total += .Item("27E").Total
                .Item("27E").Exento = 0.0R
                .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Reset to zero first, so an earlier value never carries over when nothing is captured.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("28").Total = 0.0R
                '-------------- CALCULO DE LA PERCEPCION
                If .Item("28").Capturado Then .Item("28").Total = .Item("28").Cap1

                '------------------------------------------------------------------------
                .Item("PGR1").Total += .Item("28").Total
                .Item("28").Exento = 0.0R
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 29 takes the captured Cap1 or zero and marks it all taxable, but unlike the other
    ''' concepts here it adds nothing to PGR1.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("29").Total = 0.0R
                If .Item("29").Capturado Then .Item("29").Total = .Item("29").Cap1
                .Item("29").Exento = 0.0R
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
