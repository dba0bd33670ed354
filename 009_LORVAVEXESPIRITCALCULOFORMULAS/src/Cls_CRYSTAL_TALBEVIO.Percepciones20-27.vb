' Computes payroll earnings concepts 20 through 27 for one worker and one period by reading and
' writing entries of a shared concept collection keyed by code strings. Each method sets a
' concept's Total, Exento and Gravado, and most also add the Total into the "PGR1" accumulator;
' the premium methods also write the exempt amount to "EX21" and add it to "EXEN". Order of calls
' matters: 20A writes concept 21's Cap1 and Capturado, and the proportional premium reads the
' totals of 20 and 20A, so those must run first. p_21_PRIMA_VACACIONAL_ routes to a proportional,
' anniversary or captured variant depending on the company key and gPARAMS02.TipoPrimaVacacional.
' Each method catches its own exceptions and shows them in a message box, keeping whatever it had
' already written.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.INVERT
Imports LORVAVEX.ESPIRIT.CALCULO.PROCESOS.CALCULO_DE_FINIQUITOS

Partial Public Class CLS_CRYSTAL_TALBEVIO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes concept 20 from captured days, a captured amount or the DVAC day count, then treats
    ''' all of it as taxable. Captured with nonzero Cap1: Total is days times daily salary, so Cap1
    ''' 3 with SueldoDiario 500 gives 1500. Captured with Cap1 zero: Cap2 is taken as the amount.
    ''' Not captured: DVAC.Total supplies the days. The function never assigns a return value, so it
    ''' returns Nothing.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20").Capturado Then
                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            ' Records the captured days on DVAC.Cap1 as well, so the two concepts
                            ' hold the same day count.
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    Else
                        ' When not captured and DVAC.Total is zero or negative, Total keeps
                        ' whatever value it already had before this call.
                        If .Item("DVAC").Total > 0 Then
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                            .Item("20").Cap1 = .Item("DVAC").Total
                        End If
                    End If
                    ' Runs on every path, so the Total is added to PGR1 even when it was left
                    ' unchanged from before.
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
    ''' Looks up the yearly vacation days for the worker's type and seniority, turns them into a
    ''' daily factor (days / 365), and applies it to the period's day count and daily salary.
    ''' Example: 12 vacation days gives 12/365 ≈ 0.03288; with DNOM 15, DPEND 0 and no extra day, at
    ''' SueldoDiario 500, Total ≈ 0.03288 × 15 × 500 ≈ 246.58. The factor is also stored on concept
    ''' 21, which changes how the premium methods treat 21 if they run afterwards.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' CALCULO DE VACACIONES PROPORCIONALES
        ' DIAS VACACIONES / 365 * (DIAS NOMINA + DIAS PENDIENTES) * SUELDO DIARIO

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' Number of days in the month where the period starts; only a 31-day month
                        ' can produce the extra day below.
                        Dim Dias_MesX As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim rowsTIPOS() As DataRow
                        Dim ValorF As Double
                        Dim Dias_VacJr As Integer = 0
                        Dim AniosDif As Integer

                        'COMODIN 21 UMA_PREGUNTAR
                        If (Dias_MesX = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza) Then
                            ' The extra day applies only when every condition holds: a 31-day
                            ' month, a period category starting with "Q", a month-end period, a
                            ' worker type starting with "C", and gPARAMS02.PagoConfianza set. It
                            ' adds one day to the day count used in the 20A total.
                            Dias_VacJr = 1
                        End If

                        ' Completed years of service plus 1 give the seniority row to look up.
                        AniosDif = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        ' The filter puts both values in quotes, so antiguedad is matched as text.
                        ' Example: with 3 completed years the lookup asks for antiguedad '4'.
                        rowsTIPOS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & AniosDif & "'")
                        ValorF = 0

                        ' When no row matches, ValorF stays 0, so both the 20A Total and the
                        ' factor stored on 21 become 0. When several rows match, only the first is
                        ' used.
                        If rowsTIPOS.Length > 0 Then
                            Dim Dias_Vaca As Integer = rowsTIPOS(0)("dias_vacaciones")
                            Dim Tasa_Pri_Vaca As Double = rowsTIPOS(0)("porcentaje_prima")

                            ValorF = (Dias_Vaca) / 365
                        End If

                        ' Marking 21 as captured with the factor in Cap1 makes
                        ' p_21_PRIMA_VACACIONAL_ and the proportional variant take their captured
                        ' branches if they run after this method.
                        .Item("21").Cap1 = ValorF
                        .Item("21").Capturado = True

                        .Item("20A").Cap1 = ValorF
                        .Item("20A").Total = ValorF * (.Item("DNOM").Total + .Item("DPEND").Total + Dias_VacJr) * mTRABAJADOR.SueldoDiario

                        .Item("20A").Exento = 0
                        ' The 20A amount is fully taxable, and unlike concept 20 it is not added
                        ' to PGR1 here.
                        .Item("20A").Gravado = .Item("20A").Total

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Computes the vacation premium (concept 21). A captured value is handled here directly; an
    ''' uncaptured one is passed to one of the variant methods. For a captured value, Total comes
    ''' from Cap1 days × daily salary × f_pvaca percent, or else from the Cap2 amount, or else 0.
    ''' The Total is then split against a fixed exemption cap of 15 daily UMA or 15 daily
    ''' minimum-wage units. Example: with UMA_Diario 100 the cap is 1500, so a Total of 2000 gives
    ''' Exento 1500 and Gravado 500.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                                ByVal mPERIODO As CLS_PERIODO,
                                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                                ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        With mCONCEPTOS
                            ' Exemption cap: 15 × gPARAMS02.UMA_Diario when concept 21 is flagged
                            ' Exento_UMA, otherwise 15 × gPARAMS02.SalarioMinimoDf.
                            Dim MontoPrimaVacExc As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                            '21.- PRIMA VACACIONAL CONSTITUTIVO DE SALARIO

                            If .Item("21").Capturado Then

                                If .Item("21").Cap1 <> 0 Then

                                    ' Example: Cap1 6 days, SueldoDiario 500 and f_pvaca 25 give 6
                                    ' × 500 × 0.25 = 750.
                                    .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)

                                ElseIf .Item("21").Cap2 <> 0 Then

                                    .Item("21").Total = .Item("21").Cap2

                                Else
                                    .Item("21").Total = 0 'Capturado sin valor

                                End If

                                ' EX21 is reset first, so a zero Total leaves no exemption; in
                                ' that case the Exento and Gravado of 21 are not touched.
                                .Item("EX21").Total = 0
                                If .Item("21").Total <> 0 Then
                                    ' If the cap exceeds the Total, the whole Total is exempt;
                                    ' otherwise the exemption is exactly the cap and the rest is
                                    ' taxable. Example: cap 1500 and Total 750 give Exento 750 and
                                    ' Gravado 0.
                                    If MontoPrimaVacExc > .Item("21").Total Then
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("PGR1").Total += (.Item("21").Total - MontoPrimaVacExc)
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        .Item("EX21").Total = MontoPrimaVacExc
                                        .Item("21").Exento = MontoPrimaVacExc
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If
                                End If
                            Else
                                ' Company key "003" with CategoriaFactor "C" always uses the
                                ' anniversary variant, whatever TipoPrimaVacacional says. Other
                                ' "003" categories compute no premium on this path.
                                If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                End If

                                If mTRABAJADOR.ClaveCompania.Trim <> "003" Then
                                    ' "P" selects the proportional variant, "A" the anniversary
                                    ' variant and "C" the captured variant. Any other value leaves
                                    ' concept 21 uncomputed. The captured branch above does not
                                    ' add to EXEN, but each variant does.
                                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                    Else
                                        If gPARAMS02.TipoPrimaVacacional = "A" Then
                                            p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                        Else

                                            If gPARAMS02.TipoPrimaVacacional = "C" Then
                                                p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                            End If
                                        End If
                                    End If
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
    ''' Premium computed as a percentage of vacation pay (20 + 20A), with an exemption limited by
    ''' what remains of the yearly cap after earlier periods. Example: 20 Total 1500, 20A Total
    ''' 263.01 and f_pvaca 25 give a Total of 440.75. With a cap of 1500 and 1200 already in the
    ''' EX21 annual accumulator, 300 remains, so Exento is 300 and Gravado is 140.75.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                                ByVal mPERIODO As CLS_PERIODO,
                                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                                ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        With mCONCEPTOS


                            '  CUERPO CORRECTO COMODIN 21 A UMA

                            Dim ContadorAFavor As Double

                            ' Same exemption cap rule as in p_21_PRIMA_VACACIONAL_.
                            Dim MontoPrimaVacExc As Double = Microsoft.VisualBasic.IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            '21.- PRIMA VACACIONAL CONSTITUTIVO DE SALARIO
                            If .Item("21").Capturado Then

                                If .Item("21").Cap1 <> 0 Then
                                    .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                                ElseIf .Item("21").Cap2 <> 0 Then
                                    .Item("21").Total = .Item("21").Cap2
                                ' Cap3 is read as a percentage of the combined 20 and 20A totals.
                                ' Example: Cap3 25 with 1763.01 gives 440.75.
                                ElseIf .Item("21").Cap3 <> 0 Then
                                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                                Else
                                    .Item("21").Total = 0 'Capturado sin valor
                                End If

                            Else


                                ' Se incluye el 20
                                .Item("21").Total = ((.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100))
                                ' Cap1 is set to the sum of the Cap1 values of 20 and 20A.
                                .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                            End If

                            'Calculo de excenciones de la prima vacacional
                            Dim Saldo_anual As CLS_CONCEPTO
                            ' With an annual collection, the exemption is limited by the yearly
                            ' balance; without one, each call applies the full cap by itself.
                            If Not mCONCEPTOSANUALES Is Nothing Then

                                ' AcumuladoAnual of EX21 holds the exemption already used this
                                ' year.
                                Saldo_anual = mCONCEPTOSANUALES.Item("EX21")
                                ' In the first period of the year the whole cap is available,
                                ' whatever the accumulator holds.
                                If mPERIODO.IsAnioInicio Then
                                    ContadorAFavor = MontoPrimaVacExc
                                Else
                                    ' Equality is tested on the text forms of the two numbers;
                                    ' when they match, nothing remains to exempt.
                                    If MontoPrimaVacExc.ToString = Saldo_anual.AcumuladoAnual.ToString Then
                                        ContadorAFavor = 0
                                    Else
                                        ContadorAFavor = MontoPrimaVacExc - Saldo_anual.AcumuladoAnual
                                    End If
                                End If
                                ' The floor keeps an accumulator that is above the cap from
                                ' producing a negative exemption.
                                If ContadorAFavor < 0 Then ContadorAFavor = 0

                                If ContadorAFavor > .Item("21").Total Then  '18,800 > 6,482
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                                Else
                                    ' When the remaining cap is below the Total, the exemption
                                    ' equals the remaining amount and the rest is taxable.
                                    If ContadorAFavor > 0 Then
                                        .Item("EX21").Total = ContadorAFavor
                                        .Item("21").Exento = ContadorAFavor
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        .Item("EX21").Total = 0
                                        .Item("21").Exento = 0
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If
                                End If
                            Else
                                ' Without an annual collection, a positive Total below the cap is
                                ' fully exempt; otherwise the full cap is recorded as exempt and
                                ' Gravado is Total minus the cap.
                                If MontoPrimaVacExc > .Item("21").Total And .Item("21").Total > 0 Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("PGR1").Total += (.Item("21").Total - MontoPrimaVacExc)
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = MontoPrimaVacExc
                                    .Item("21").Exento = MontoPrimaVacExc
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If
                            ' Adds to EXEN on each call, so calling this method twice for the same
                            ' period adds the exemption twice.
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
    ''' Pays the premium only when the worker's anniversary falls inside a date window chosen by
    ''' gPARAMS02.Frecuencia_PrimaVac. The amount is f_vaca days × daily salary × f_pvaca percent,
    ''' with the same yearly-balance exemption as the proportional variant. Example: hired
    ''' 15/03/2019, Ejercicio 2024, "PA" period 01/03/2024–15/03/2024; the anniversary 15/3/2024 is
    ''' inside, so with f_vaca 12, SueldoDiario 500 and f_pvaca 25 the Total is 1500.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        ' OPCION A FAVOR EXENCION PRIMA VACACIONAL

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        With mCONCEPTOS

                            ' Company "003" with CategoriaFactor "S" is handed to the proportional
                            ' variant instead, and Exit Function skips the EXEN update below; the
                            ' proportional variant does that update itself.
                            If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor = "S" Then

                                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                Exit Function

                            End If
                            Dim Obj_Exento As CLS_CONCEPTO
                            Dim FechaCalculo As Date

                            Dim Dias_Antiguedad As Integer = 0
                            Dim Dias_Aniversario As Integer = 0
                            Dim diasAFavor As Double
                            Dim ExentoPrimVac As Integer
                            Dim MontoPrimaVacExc As Double = Microsoft.VisualBasic.IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            Dim AnioLimit As String
                            Dim TEST1 As Date
                            Dim TEST2 As Date
                            Dim puedeCalcular As Boolean = False

                            ' A FechaIngreso equal to the bare midnight literal, which is the
                            ' default Date value, counts as unset, and FechaAlta is used instead.
                            FechaCalculo = IIf(mTRABAJADOR.FechaIngreso = #12:00:00 AM#, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                            ' In a non-leap period a 29 February hire date is moved to 28
                            ' February, so the anniversary string below can still be parsed as a
                            ' valid date.
                            If mPERIODO.IsBisiesto = False Then
                                If CDate(FechaCalculo).Day.ToString = "29" And CDate(FechaCalculo).Month.ToString = "2" Then
                                    FechaCalculo = CDate(FechaCalculo).AddDays(-1)
                                End If
                            End If

                            ' The anniversary in the fiscal year is built as day/month/year text;
                            ' CDate parses it with the current culture, so the comparisons below
                            ' rely on a day-first date format.
                            AnioLimit = CDate(FechaCalculo).Day.ToString & "/" & CDate(FechaCalculo).Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim

                            ' "PA" uses the period's own dates as the window, and any period may
                            ' pay.
                            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                                TEST1 = mPERIODO.FechaInicial
                                TEST2 = mPERIODO.FechaFinal
                                puedeCalcular = True
                            End If

                            ' "IM" and "FM" use the whole month given by MesAcumula as the window,
                            ' but they pay only in the period flagged as month start ("IM") or
                            ' month end ("FM").
                            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                                TEST1 = "1" & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                                TEST2 = mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio

                                If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                                    puedeCalcular = True
                                End If

                                If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                                    puedeCalcular = True
                                End If
                            End If

                            ' f_vaca supplies the days and f_pvaca the percentage applied to the
                            ' daily salary.
                            Dias_Antiguedad = mTRABAJADOR.f_vaca
                            Dias_Aniversario = mTRABAJADOR.f_pvaca

                            '21.- PRIMA VACACIONAL FACTOR PARA ENTRE LA CANTIDAD DE 15 DIAS SMVDF
                            If puedeCalcular = True And CDate(FechaCalculo) < TEST1 And CDate(TEST1) <= CDate(AnioLimit) And CDate(TEST2) >= CDate(AnioLimit) Then

                                Convert.ToDouble(Math.Truncate(CDec(DateDiff(DateInterval.Day, CDate(FechaCalculo), mPERIODO.FechaInicial.AddMonths(-2)) / 365)))

                                ' Paid only when the hire date is before the window start and the
                                ' anniversary lies between TEST1 and TEST2 inclusive; otherwise
                                ' concept 21 is not written here.
                                .Item("21").Total = Dias_Antiguedad * mTRABAJADOR.SueldoDiario * (Dias_Aniversario / 100)
                                .Item("21").Cap1 = Dias_Antiguedad

                                ' For company key "009" the total is rescaled: Cap3 keeps the
                                ' yearly total divided by 365, and Total becomes Cap3 times the
                                ' value computed into ExentoPrimVac.
                                If mTRABAJADOR.ClaveCompania.Trim = "009" Then
                                    'Calculo de prima Vacional sobre meses trabajados
                                    .Item("21").Cap3 = .Item("21").Total / 365
                                    ExentoPrimVac = DateDiff("d", CDate("16/01/2014"), (CDate(FechaCalculo).Day.ToString & "/" & CDate(FechaCalculo).Month.ToString & "/" & DateTime.Now.Year.ToString)) And (mPERIODO.FechaFinal >= (CDate(FechaCalculo).Day.ToString & "/" & CDate(FechaCalculo).Month.ToString & "/" & DateTime.Now.Year.ToString))
                                    .Item("21").Total = .Item("21").Cap3 * ExentoPrimVac
                                End If

                                ' Same yearly-balance split as the proportional variant: the cap
                                ' minus EX21.AcumuladoAnual, or the full cap in the first period
                                ' of the year, floored at 0 and compared with the Total.
                                If Not mCONCEPTOSANUALES Is Nothing Then
                                    Obj_Exento = mCONCEPTOSANUALES.Item("EX21")
                                    If mPERIODO.IsAnioInicio Then
                                        diasAFavor = MontoPrimaVacExc
                                    Else
                                        If MontoPrimaVacExc.ToString.Trim = Obj_Exento.AcumuladoAnual.ToString.Trim Then
                                            diasAFavor = 0
                                        Else
                                            diasAFavor = MontoPrimaVacExc - Obj_Exento.AcumuladoAnual
                                        End If
                                    End If

                                    If diasAFavor < 0 Then diasAFavor = 0
                                    If diasAFavor > .Item("21").Total Then  '18,800 > 6,482
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        If diasAFavor > 0 Then
                                            .Item("EX21").Total = diasAFavor
                                            .Item("21").Exento = diasAFavor
                                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                        ElseIf diasAFavor = 0 Then
                                            .Item("EX21").Total = 0
                                            .Item("21").Exento = 0
                                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                        End If
                                    End If
                                Else
                                    If MontoPrimaVacExc > .Item("21").Total And .Item("21").Total > 0 Then
                                        .Item("EX21").Total = MontoPrimaVacExc
                                        .Item("PGR1").Total += (.Item("21").Total - MontoPrimaVacExc)
                                        .Item("21").Exento = MontoPrimaVacExc
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If
                                End If

                            End If
                            ' Runs outside the window check, so it adds whatever EX21.Total holds
                            ' even in periods where no premium was computed.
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
    ''' Premium taken from captured values only. When concept 21 is not captured, its Total is left
    ''' as it was, and only the exemption split runs. The split matches the proportional variant,
    ''' except that it always subtracts the annual accumulator, without first comparing text forms.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                                ByVal mPERIODO As CLS_PERIODO,
                                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                                ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        With mCONCEPTOS

                            Dim MontoPrimaVacExc As Double = Microsoft.VisualBasic.IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                            '21.- PRIMA VACACIONAL FACTOR PARA ENTRE LA CANTIDAD DE 15 DIAS SMVDF
                            If .Item("21").Capturado Then
                                If .Item("21").Cap1 <> 0 Then
                                    ' Cap2 is overwritten with f_pvaca, so any captured Cap2 is
                                    ' replaced. Example: Cap1 6, SueldoDiario 500 and f_pvaca 25
                                    ' give 750.
                                    .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                    .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                                Else
                                    ' When Cap1 is zero, Cap3 is used directly as the premium
                                    ' amount.
                                    .Item("21").Total = .Item("21").Cap3
                                End If
                            End If

                            'Calculo de excenciones de la prima vacacional
                            Dim diasAFavor As Double
                            Dim Saldo_anual As CLS_CONCEPTO
                            If Not mCONCEPTOSANUALES Is Nothing Then
                                Saldo_anual = mCONCEPTOSANUALES.Item("EX21")
                                If mPERIODO.IsAnioInicio Then
                                    diasAFavor = MontoPrimaVacExc
                                Else
                                    ' Outside the first period, the cap minus the yearly
                                    ' accumulated exemption is what remains; the floor below
                                    ' clamps negatives to 0.
                                    diasAFavor = MontoPrimaVacExc - Saldo_anual.AcumuladoAnual
                                End If
                                If diasAFavor < 0 Then diasAFavor = 0
                                If diasAFavor > .Item("21").Total Then  '18,800 > 6,482
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    If diasAFavor > 0 Then
                                        .Item("EX21").Total = diasAFavor
                                        .Item("21").Exento = diasAFavor
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        .Item("EX21").Total = 0
                                        .Item("21").Exento = 0
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If
                                End If
                            Else
                                If MontoPrimaVacExc > .Item("21").Total And .Item("21").Total > 0 Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("PGR1").Total += (.Item("21").Total - MontoPrimaVacExc)
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = MontoPrimaVacExc
                                    .Item("21").Exento = MontoPrimaVacExc
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If

                            ' Adds the period exemption to EXEN on each call.
                            .Item("EXEN").Total += .Item("EX21").Total
                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Concept 21A takes the captured Cap1 as its amount, is fully taxable and is added to PGR1;
    ''' when not captured, the existing Total is kept.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                            ByVal mPERIODO As CLS_PERIODO,
                                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS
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
    ''' Concept 22 takes the first nonzero of Cap1, Cap2 and Cap3, whether or not it is flagged as
    ''' captured. Example: Cap1 0 and Cap2 300 give 300. When all three are zero, the existing Total
    ''' is kept and still added to PGR1.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                                ByVal mPERIODO As CLS_PERIODO,
                                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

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
    ''' Concept 23 takes the captured Cap1 as its amount, is fully taxable and is added to PGR1.
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                     ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS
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
    ''' <summary>
    ''' Concept 24 stores the captured Cap1 as a negative amount, and it is not added to PGR1.
    ''' Example: Cap1 200 gives Total −200 and Gravado −200.
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        'DESCUENTO PAGO EN EXCESO 

        Try
            With mCONCEPTOS
                If .Item("24").Capturado Then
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
    ''' Concept 25 uses the same first-nonzero rule over Cap1, Cap2 and Cap3 as concept 22, and adds
    ''' the result to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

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
    ''' Prorates a captured amount in Cap1 by the days counted in the period: 30 days for company
    ''' key "008", 15 days for CategoriaFactor "C", or else the days in the month where the period
    ''' starts. Example: Cap1 3000 with 15 days in a 31-day month gives 3000 / 31 × 15 ≈ 1451.61.
    ''' The same inputs with category "C" give 3000.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                                ByVal mPERIODO As CLS_PERIODO,
                                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        Dim Dias_Month As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim DiasX As Double
                        ' Days counted: the DVIG, DVAC, SEPD and DPEND totals added together.
                        DiasX = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total

                        ' The sum of DIASF, DIASP and DIASS is subtracted as one amount, so all
                        ' three reduce the count.
                        DiasX -= .Item("DIASF").Total + .Item("DIASP").Total + .Item("DIASS").Total

                        If .Item("27").Capturado Then
                            If mTRABAJADOR.ClaveCompania.Trim = "008" Then
                                .Item("27").Total = (.Item("27").Cap1 / 30) * DiasX
                            Else
                                'CASO q se hace proporcion a quincenal
                                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                    .Item("27").Total = (.Item("27").Cap1 / 15) * DiasX
                                Else
                                    .Item("27").Total = (.Item("27").Cap1 / Dias_Month) * DiasX
                                End If
                            End If
                        End If

                        ' Added to PGR1 even when not captured, using whatever Total the concept
                        ' already held.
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

End Class
