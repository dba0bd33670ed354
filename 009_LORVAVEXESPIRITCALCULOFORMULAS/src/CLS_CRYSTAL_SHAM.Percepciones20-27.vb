' Computes payroll perception concepts 20 through 27 (vacation pay, proportional vacation,
' vacation premium and several captured amounts) by reading and writing items of a concept
' collection keyed by code. Each routine fills an item's Total, then splits it into Exento and
' Gravado, and most add the Total into the running PGR1 item with +=, so each should run once per
' calculation pass. The premium routines also add EX21 into EXEN. p_21_PRIMA_VACACIONAL_ picks one
' of three premium variants from company key, CategoriaFactor and gPARAMS02 settings. The
' proportional variant reads the 20 and 20A totals, so those routines must run first. Every
' routine catches its own exceptions and shows them in a message box, leaving any items already
' written in place.
Imports LORVAVEX.ESPIRIT.MODELO
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports Procesos

Partial Public Class CLS_CRYSTAL_SHAM
    Implements I_FORMULARIO
    ''' <summary>
    ''' Vacation pay for concept 20. A captured Cap1 is a day count paid at SueldoDiario and copied
    ''' to DVAC. A captured zero Cap1 takes Cap2 as an amount. Otherwise the pay comes from the DVAC
    ''' day total. Example: Cap1 = 3 and SueldoDiario = 400 give Total 1200. If 20 is not captured
    ''' and DVAC is 0, Total keeps its earlier value.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20").Capturado = True Then
                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            ' Copying the captured days into DVAC lets other routines that read
                            ' DVAC days, such as the rent aid in p_27_AYUDA_RENTA_, count these
                            ' vacation days.
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    ' Reverse direction: DVAC days drive the amount, and Cap1 is filled so later
                    ' readers of 20 Cap1 see the day count.
                    ElseIf .Item("DVAC").Total > 0 Then
                        .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                        .Item("20").Cap1 = .Item("DVAC").Total
                    End If

                    .Item("PGR1").Total += .Item("20").Total
                    ' Concept 20 is always fully Gravado, so Gravado equals Total.
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Proportional vacation pay for concept 20A. It looks up the yearly vacation days for the
    ''' worker type and seniority, turns them into a daily fraction (days / 365) and applies that
    ''' fraction to the period's paid days. The same fraction is stored in 21 Cap1 with 21 marked
    ''' Capturado, so a later call to p_21_PRIMA_VACACIONAL_ takes its captured branch and computes
    ''' the premium from that fraction.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' Length of the month that holds the period start; used only to test for a
                        ' 31-day month below.
                        Dim total_dias As Integer = DateTime.DaysInMonth(Microsoft.VisualBasic.DateAndTime.Year(mPERIODO.FechaInicial), Microsoft.VisualBasic.DateAndTime.Month(mPERIODO.FechaInicial))
                        Dim dias As Integer = 0
                        ' Adds one extra paid day only when every condition holds: a 31-day month,
                        ' a period category starting with "Q", the month's closing period, a
                        ' worker type starting with "C", and gPARAMS02.PagoConfianza enabled.
                        If total_dias = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                            dias = 1

                        End If


                        ' Completed years worked, plus 1. Example: hired December 2020, period
                        ' ending January 2021 gives 0 + 1 = 1.
                        Dim aux_antigu As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                        ' Filters the in-memory integration table by worker type and seniority.
                        ' Single quotes in the worker type are doubled so the filter expression
                        ' stays well formed. Seniority is compared as a quoted string.
                        Dim rows() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & aux_antigu & "'")

                        Dim proporcionAux As Double = 0
                        ' Only the first matching row is used. With no match the fraction stays 0,
                        ' so 20A Total becomes 0 and 21 Cap1 is set to 0.
                        If rows.Length > 0 Then
                            Dim dias_vacaciones As Integer = rows(0).Item("dias_vacaciones")
                            Dim primaVacacional As Double = rows(0).Item("porcentaje_prima")
                            proporcionAux = dias_vacaciones / 365
                        End If
                        ' Overwrites any value captured for concept 21 and forces its Capturado
                        ' flag on.
                        .Item("21").Cap1 = proporcionAux
                        .Item("21").Capturado = True
                        .Item("20A").Cap1 = proporcionAux
                        ' Example: 12 vacation days give 12/365 ≈ 0.032877. With DNOM 15, DPEND 0,
                        ' one extra day and SueldoDiario 400: 0.032877 × 16 × 400 ≈ 210.41.
                        .Item("20A").Total = proporcionAux * (.Item("DNOM").Total + .Item("DPEND").Total + dias) * mTRABAJADOR.SueldoDiario

                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Entry point for the vacation premium, concept 21. When 21 is captured, it computes the
    ''' amount and the exempt part here. Otherwise it hands the work to one of the three variant
    ''' routines below. Company key 003 with trimmed CategoriaFactor "C" always uses the anniversary
    ''' variant. For other companies, gPARAMS02.TipoPrimaVacacional "P", "A" or "C" selects the
    ''' variant. Company 003 with any other category, or an unknown TipoPrimaVacacional, leaves 21
    ''' untouched.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        With mCONCEPTOS
                            Dim UMA_EX_21 As Double
                            ' Exemption cap of 15 times a daily base: UMA_Diario when the
                            ' concept's Exento_UMA flag is set, else SalarioMinimoDf. Example: a
                            ' daily base of 100 gives a cap of 1500.
                            UMA_EX_21 = IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                            ' Order of precedence for captured values: Cap1 as days at
                            ' SueldoDiario times the f_pvaca percentage, then Cap2 as a fixed
                            ' amount, else zero. Example: Cap1 10, SueldoDiario 400, f_pvaca 25
                            ' give 10 × 400 × 0.25 = 1000.
                            If .Item("21").Capturado Then
                                If .Item("21").Cap1 <> 0 Then
                                    .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                                ElseIf .Item("21").Cap2 <> 0 Then
                                    .Item("21").Total = .Item("21").Cap2
                                Else
                                    .Item("21").Total = 0
                                End If

                                ' The cap is applied to this payment alone, without annual
                                ' accumulations. A Total of 1000 under a 1500 cap is fully Exento.
                                ' A Total of 2000 gives Exento 1500 and Gravado 500. In this
                                ' branch EX21 is not added into EXEN.
                                .Item("EX21").Total = 0
                                If .Item("21").Total > 0 AndAlso .Item("21").Total <> 0 Then
                                    If UMA_EX_21 > .Item("21").Total Then
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("PGR1").Total += (.Item("21").Total - UMA_EX_21)
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        .Item("EX21").Total = UMA_EX_21
                                        .Item("21").Exento = UMA_EX_21
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If
                                End If
                            Else
                                If mTRABAJADOR.ClaveCompania.Trim() = "003" And mTRABAJADOR.CategoriaFactor.Trim() = "C" Then
                                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                End If
                                If mTRABAJADOR.ClaveCompania.Trim() <> "003" Then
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
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Proportional premium: the percentage f_pvaca applied to the vacation pay already computed in
    ''' 20 and 20A. The exempt part is limited by what remains of the yearly cap after the EX21
    ''' annual accumulation, when annual concepts are supplied.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        With mCONCEPTOS
                            Dim UMA_EX_21 As Double
                            UMA_EX_21 = IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            ' Captured precedence: Cap1 as days at SueldoDiario times f_pvaca,
                            ' then Cap2 as an amount, then Cap3 as a percentage of the 20 plus 20A
                            ' pay, else zero.
                            If .Item("21").Capturado Then
                                If .Item("21").Cap1 <> 0 Then
                                    .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                                ElseIf .Item("21").Cap2 <> 0 Then
                                    .Item("21").Total = .Item("21").Cap2
                                ElseIf .Item("21").Cap3 <> 0 Then
                                    ' Example: 20 Total 1200, 20A Total 210, Cap3 25 give (1200 +
                                    ' 210) × 0.25 = 352.50.
                                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                                Else
                                    .Item("21").Total = 0
                                End If
                            Else
                                ' Depends on p_20_VACACIONES_ and p_20A_VacacionesProporcionNom
                                ' having already set their Totals in this pass. The summed day
                                ' values are recorded in 21 Cap1.
                                .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                                .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                            End If

                            Dim UMA As Double
                            ' With annual concepts, the cap still available is the full cap in the
                            ' first period of the year; otherwise it is the cap minus the EX21
                            ' amount accumulated this year.
                            If Not mCONCEPTOSANUALES Is Nothing Then
                                Dim concepto As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                                If mPERIODO.IsAnioInicio = True Then
                                    UMA = UMA_EX_21
                                Else
                                    ' The values are compared through their string forms. When the
                                    ' accumulated exemption equals the cap, nothing remains to
                                    ' exempt.
                                    If UMA_EX_21.ToString = concepto.AcumuladoAnual.ToString Then
                                        UMA = 0
                                    Else
                                        UMA = UMA_EX_21 - concepto.AcumuladoAnual
                                    End If
                                End If
                                ' An accumulation above the cap would give a negative remainder,
                                ' so it is clamped to 0, making the whole premium Gravado.
                                ' Example: cap 1500, accumulated 1000 and Total 800 give Exento
                                ' 500 and Gravado 300.
                                If UMA < 0 Then UMA = 0
                                If UMA > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                ElseIf UMA > 0 Then
                                    .Item("EX21").Total = UMA
                                    .Item("21").Exento = UMA
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = 0
                                    .Item("21").Exento = 0
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            Else
                                ' Without annual concepts, the full cap is measured against this
                                ' payment alone, as in the captured branch of
                                ' p_21_PRIMA_VACACIONAL_.
                                If UMA_EX_21 > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("PGR1").Total += (.Item("21").Total - UMA_EX_21)
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = UMA_EX_21
                                    .Item("21").Exento = UMA_EX_21
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If
                            ' EXEN accumulates, so running this routine twice in one pass would
                            ' add the exemption twice.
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
    ''' Anniversary premium: pays f_vaca days at SueldoDiario times f_pvaca percent only in the
    ''' payroll whose date window contains the worker's hiring anniversary for the fiscal year.
    ''' Company 003 with CategoriaFactor "S" is sent to the proportional variant instead. The exempt
    ''' split uses the same remaining-cap rule as the proportional variant.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If mTRABAJADOR.ClaveCompania.Trim() = "003" And mTRABAJADOR.CategoriaFactor = "S" Then
                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        Else
                            Dim vacaciones As Integer = 0
                            Dim prima As Integer = 0
                            Dim UMA_21 As Double
                            Dim fecha_acc As String
                            Dim fecha_aniv As Date
                            Dim fecha_sist As Date
                            Dim paga As Boolean = False
                            ' Same 15-times daily base cap as the other premium routines.
                            UMA_21 = IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            Dim ldt_ingreso As Date
                            ' A FechaIngreso left at DateTime.MinValue is treated as missing, and
                            ' FechaAlta is used instead.
                            ldt_ingreso = IIf(mTRABAJADOR.FechaIngreso = DateTime.MinValue, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                            ' A 29 February start date is moved to 28 February when the period's
                            ' year is not leap, so the anniversary string built next is a real
                            ' date.
                            If mPERIODO.IsBisiesto = False And ldt_ingreso.Day.ToString() = "29" And ldt_ingreso.Month.ToString() = "2" Then
                                ldt_ingreso = ldt_ingreso.AddDays(-1)
                            End If


                            ' Anniversary in the fiscal year, built as day/month/year text. The
                            ' CDate conversions below read it through the current culture, so that
                            ' order must match the culture's date format.
                            fecha_acc = ldt_ingreso.Day.ToString & "/" & ldt_ingreso.Month.ToString & "/" + mPERIODO.Ejercicio.ToString().Trim
                            ' Frequency "PA" uses the period's own dates as the window and always
                            ' allows payment.
                            If (gPARAMS02.Frecuencia_PrimaVac.Trim = "PA") Then
                                fecha_aniv = mPERIODO.FechaInicial
                                fecha_sist = mPERIODO.FechaFinal
                                paga = True
                            End If
                            ' "IM" and "FM" widen the window to the whole accumulation month, from
                            ' day 1 to Dias_Mes. They pay only in the month's first period ("IM")
                            ' or last period ("FM"). Any other frequency leaves paga False, so no
                            ' premium is computed.
                            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                                'indica la fecha de la nomina que aplica para el anniversario por ende los dias y pago
                                fecha_aniv = "1/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                                fecha_sist = mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                                If mPERIODO.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                                    paga = True
                                End If
                                If mPERIODO.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                                    paga = True
                                End If
                            End If

                            vacaciones = mTRABAJADOR.f_vaca
                            prima = mTRABAJADOR.f_pvaca
                            ' Pays only when the worker started before the window opens and the
                            ' anniversary falls inside it. Example with "PA": hired 10/03/2018,
                            ' Ejercicio 2024, period 01/03 to 15/03 pays; a period 16/03 to 31/03
                            ' does not.
                            If paga = True And ldt_ingreso < fecha_aniv And fecha_aniv <= CDate(fecha_acc) And fecha_sist >= CDate(fecha_acc) Then

                                Dim anos As Double
                                anos = Decimal.Truncate(DateDiff(DateInterval.Day, ldt_ingreso, mPERIODO.FechaInicial.AddMonths(-2), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) / 365)
                                ' Example: f_vaca 12, SueldoDiario 400, f_pvaca 25 give 12 × 400 ×
                                ' 0.25 = 1200, and Cap1 records the 12 days.
                                .Item("21").Total = vacaciones * mTRABAJADOR.SueldoDiario * (prima / 100)
                                .Item("21").Cap1 = vacaciones
                                ' For company key 009, Cap3 holds Total / 365 and Total is
                                ' recomputed as Cap3 times a day count.
                                If mTRABAJADOR.ClaveCompania.Trim() = "009" Then
                                    .Item("21").Cap3 = .Item("21").Total / 365
                                    Dim dia As Integer = DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(ldt_ingreso.Day.ToString() & "/" & ldt_ingreso.Month.ToString() & "/" & DateTime.Now.Year), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) And (mPERIODO.FechaFinal >= CDate(ldt_ingreso.Day.ToString() & "/" & ldt_ingreso.Month.ToString() & "/" & DateTime.Now.Year))
                                    .Item("21").Total = .Item("21").Cap3 * dia
                                End If

                                Dim UMA As Double

                                ' Remaining-cap logic matches the proportional variant. Here the
                                ' equality test trims both string forms before comparing.
                                If Not mCONCEPTOSANUALES Is Nothing Then
                                    Dim concepto As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                                    If mPERIODO.IsAnioInicio = True Then
                                        UMA = UMA_21
                                    Else
                                        If UMA_21.ToString.Trim = concepto.AcumuladoAnual.ToString.Trim() Then
                                            UMA = 0
                                        Else
                                            UMA = UMA_21 - (concepto.AcumuladoAnual)
                                        End If
                                    End If
                                    If UMA < 0 Then UMA = 0
                                    ' A remainder above the premium exempts all of it. A positive
                                    ' smaller remainder exempts only that much. A zero remainder
                                    ' leaves everything Gravado.
                                    If UMA > .Item("21").Total Then
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    ElseIf UMA > 0 Then
                                        .Item("EX21").Total = UMA
                                        .Item("21").Exento = UMA
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    ElseIf UMA = 0 Then
                                        .Item("EX21").Total = 0
                                        .Item("21").Exento = 0
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If
                                Else
                                    If UMA_21 > .Item("21").Total Then
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("PGR1").Total += (.Item("21").Total - UMA_21)
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        .Item("EX21").Total = UMA_21
                                        .Item("21").Exento = UMA_21
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If
                                End If
                            End If
                            ' Runs even when no premium was paid, so EXEN receives whatever value
                            ' EX21 already holds.
                            .Item("EXEN").Total += .Item("EX21").Total
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured premium variant: when 21 is captured, Cap1 days are paid at SueldoDiario with the
    ''' worker's f_pvaca percentage, which is written into Cap2. Otherwise Cap3 is taken as the
    ''' amount. An uncaptured 21 keeps its earlier Total, and the cap split still runs on it.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        With mCONCEPTOS
                            Dim UMA_EX_21 As Double
                            UMA_EX_21 = IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            ' Cap2 is overwritten here, so any value typed into Cap2 is replaced
                            ' by f_pvaca before use.
                            If .Item("21").Capturado Then
                                If .Item("21").Cap1 <> 0 Then
                                    .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                    .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                                Else
                                    .Item("21").Total = .Item("21").Cap3
                                End If
                            End If
                            Dim UMA As Double

                            If Not mCONCEPTOSANUALES Is Nothing Then
                                Dim concepto As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                                If mPERIODO.IsAnioInicio = True Then
                                    UMA = UMA_EX_21
                                Else
                                    ' Unlike the other two variants, there is no equality
                                    ' shortcut. An accumulation at or above the cap gives 0 or
                                    ' less, and the clamp below turns that into 0.
                                    UMA = UMA_EX_21 - concepto.AcumuladoAnual
                                End If
                                If UMA < 0 Then UMA = 0
                                If UMA > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                ElseIf UMA > 0 Then
                                    .Item("EX21").Total = UMA
                                    .Item("21").Exento = UMA
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = 0
                                    .Item("21").Exento = 0
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            Else
                                If UMA_EX_21 > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("PGR1").Total += (.Item("21").Total - UMA_EX_21)
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = UMA_EX_21
                                    .Item("21").Exento = UMA_EX_21
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If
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
    ''' Prior-year vacation premium, concept 21A: the captured Cap1 amount, fully Gravado and added
    ''' to PGR1.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' If 21A is not captured, its existing Total is kept and still added to PGR1.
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
    ''' Productivity bonus, concept 22: the first nonzero of Cap1, Cap2 and Cap3 becomes Total. It
    ''' does not check Capturado. If all three are zero, Total keeps its earlier value.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' Example: Cap1 0, Cap2 500, Cap3 800 give Total 500.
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
    ''' Concept 23: the captured Cap1 amount, fully Gravado and added into PGR1. If 23 is not
    ''' captured, the existing Total is kept.
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Concept 24 is a deduction. The captured Cap1 is stored as a negative Total, and it is not
    ''' added into PGR1.
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("24").Capturado = True Then
                    ' Example: Cap1 250 gives Total −250 and Gravado −250.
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
    ''' Concept 25 follows the same first-nonzero Cap1, Cap2, Cap3 rule as concept 22, and the
    ''' result is fully Gravado and added into PGR1.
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
    ''' Rent aid, concept 27: the captured monthly Cap1 is prorated by the days the worker actually
    ''' counted in the period. The divisor depends on company and category.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        ' Days in the month that holds the period start; this is the divisor used
                        ' when neither special case below applies.
                        Dim total_dias As Integer = DateTime.DaysInMonth(Microsoft.VisualBasic.DateAndTime.Year(mPERIODO.FechaInicial), Microsoft.VisualBasic.DateAndTime.Month(mPERIODO.FechaInicial))
                        ' Counted days are DVIG, DVAC, SEPD and DPEND, minus DIASF, DIASP and
                        ' DIASS. Example: 15 + 0 + 0 + 0 − 1 = 14.
                        Dim total As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                        total -= .Item("DIASF").Total + .Item("DIASP").Total + .Item("DIASS").Total
                        ' With Cap1 3000 and 14 days: company 008 divides by 30 (1400), category
                        ' "C" divides by 15 (2800), otherwise a 31-day month gives about 1354.84.
                        ' An uncaptured 27 keeps its earlier Total.
                        If .Item("27").Capturado = True Then
                            If mTRABAJADOR.ClaveCompania.Trim() = "008" Then
                                .Item("27").Total = (.Item("27").Cap1 / 30) * total
                            ElseIf mTRABAJADOR.CategoriaFactor.Trim() = "C" Then
                                .Item("27").Total = (.Item("27").Cap1 / 15) * total
                            Else
                                .Item("27").Total = (.Item("27").Cap1 / total_dias) * total
                            End If
                        End If
                        ' Added into PGR1 whether or not it was recalculated, and fully Gravado.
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
