' Computes payroll perception concepts 20 through 27: vacation pay, proportional vacation pay, the
' vacation premium with its exempt share, the prior-year premium, productivity award,
' gratification, overpayment discount, incentive and rent help. Each method reads and writes
' entries of the concept collection by key, setting Total, Exento and Gravado, and most add their
' Total to the "PGR1" accumulator. p_21_PRIMA_VACACIONAL_ picks one of three premium variants from
' the company key and gPARAMS02.TipoPrimaVacacional, and those variants add the premium's exempt
' part "EX21" into "EXEN". Every method catches its own exceptions and shows a message box, so a
' failure leaves earlier writes in place and the run continues.
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Math
Partial Public Class CLS_CRYSTAL_LORRITOR
    Implements I_FORMULARIO
#Region "PERCEPCIONES"
#Region " CONCEPTO 20 : VACACIONES "
    ''' <summary>
    ''' Concept 20 vacation pay. Captured days in Cap1 win over a captured amount in Cap2;
    ''' uncaptured, the day count comes from DVAC. Example: Cap1 = 6, SueldoDiario = 500 gives Total
    ''' 3000. The function has no Return, so its results exist only as changes to the collection.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("20").Capturado Then 'si esta capturado
                        If .Item("20").Cap1 <> 0 Then 'DIAS DE VACACIONES DEL TRABAJADOR CAPTURADOS
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            ' Copies the captured days into DVAC so code reading DVAC sees the
                            ' same day count as concept 20.
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else 'MONTO CAPTURADO DEL IMSS
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    Else  'no esta capturado
                        ' When not captured and DVAC is zero or negative, Total is not reset and
                        ' keeps whatever value it already held, and that value is still added to
                        ' PGR1 below.
                        If .Item("DVAC").Total > 0 Then
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                            .Item("20").Cap1 = .Item("DVAC").Total
                        End If
                    End If

                    ' Accumulates into PGR1, so running this method twice in one period counts the
                    ' amount twice.
                    .Item("PGR1").Total += .Item("20").Total

                    'INFORMACION DEL IMSS
                    .Item("20").Exento = 0.0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

#End Region
#Region " CONCEPTO 20A : VACACIONES POR PROPORCION MENSUAL NOMINA "
    ''' <summary>
    ''' Concept 20A pays vacations in proportion to payroll days: the vacation days for the worker's
    ''' type and seniority, divided by 365, times DNOM plus DPEND days, plus one extra day in the
    ''' case built below, times SueldoDiario.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim diasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                        Dim mes31 As Integer = 0
                        ' The extra day is 1 only when every test holds: the month of FechaInicial
                        ' has 31 days, Categoria starts with "Q", the period closes the month,
                        ' TipoTrabajador starts with "C" and gPARAMS02.PagoConfianza is set. And
                        ' does not short-circuit, so all operands are evaluated.
                        If diasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then mes31 = 1

                        ' Completed anniversaries are counted, plus one. A hire on 31/12/2020
                        ' with a period ending 2/1/2021 gives 0 + 1 = 1.
                        Dim aa As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        Dim FILAS As DataRow()
                        ' Looks up the integration row by worker type and seniority year aa;
                        ' antiguedad is matched as a quoted literal.
                        FILAS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & aa & "'")
                        Dim p_vacaciones = 0.0
                        ' Only the first matching row is read; with no row p_vacaciones stays 0,
                        ' so both 20A and the days handed to concept 21 become 0.
                        If FILAS.Length > 0 Then
                            Dim dias_vacaciones = CInt(FILAS(0).Item("dias_vacaciones"))
                            Dim porcentaje_prima = CDbl(FILAS(0).Item("porcentaje_prima"))
                            ' Integer division with / yields a Double, so 12 days gives 12 / 365 ≈
                            ' 0.032877 days earned per day worked.
                            p_vacaciones = (dias_vacaciones / 365)
                        End If

                        ' Marking concept 21 as captured, with Cap1 holding the proportional
                        ' days of the period, makes a later p_21_PRIMA_VACACIONAL_ take its captured
                        ' branch: Total = days × SueldoDiario × f_pvaca / 100. This method
                        ' must therefore run before concept 21. With no matching row the
                        ' fraction is 0, and concept 21 then falls through to Cap2.
                        .Item("21").Cap1 = p_vacaciones * (.Item("DNOM").Total + .Item("DPEND").Total + mes31)
                        .Item("21").Capturado = True

                        ' Cap1 of 20A keeps the daily fraction, not a day count; the proportional
                        ' premium's uncaptured branch adds this value to concept 20's Cap1.
                        .Item("20A").Cap1 = p_vacaciones

                        ' Example: fraction 12/365, DNOM 15, DPEND 0, mes31 1 gives 16 × 12 / 365
                        ' ≈ 0.526 days, times SueldoDiario 500 ≈ 263.01.
                        .Item("20A").Total = p_vacaciones * (.Item("DNOM").Total + .Item("DPEND").Total + mes31) * mTRABAJADOR.SueldoDiario

                        'INFORMACION DEL IMSS
                        .Item("20A").Exento = 0.0
                        ' Fully taxed, and unlike concept 20 this amount is not added to PGR1.
                        .Item("20A").Gravado = .Item("20A").Total
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function
#End Region
#Region " CONCEPTO 21 : PRIMA VACACIONAL "
    ''' <summary>
    ''' Concept 21 vacation premium. A captured premium is computed here with a per-period exemption
    ''' cap; an uncaptured one is handed to a variant chosen by company key and
    ''' gPARAMS02.TipoPrimaVacacional.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try


            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        With mCONCEPTOS
                            ' The exemption cap is 15 days of either the daily UMA or the minimum
                            ' wage, chosen by Exento_UMA; with UMA_Diario 100 the cap is 1500. IIf
                            ' evaluates both arms before choosing.
                            Dim tUMA As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15) 'exento de acuerdo al SM del D.F. (pr informacion del IMSS)

                            If .Item("21").Capturado Then 'SI ESTA CAPTURADO
                                If .Item("21").Cap1 <> 0 Then 'DIAS DE VACACIONES MULTIPLICADOS POR SU SUELDO DIARIO

                                    ' Example: Cap1 1.5 days × SueldoDiario 500 × f_pvaca 25 / 100
                                    ' = 187.5. After p_20A_VacacionesProporcionNom has run, Cap1
                                    ' holds the proportional days it set.
                                    .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                                ElseIf .Item("21").Cap2 <> 0 Then 'MONTO CAPTURADO DEL IMSS

                                    .Item("21").Total = .Item("21").Cap2
                                Else
                                    .Item("21").Total = 0
                                End If
                                'OBTENEMOS EL EXENTO DE LA PRIMA VACACIONAL
                                .Item("EX21").Total = 0
                                ' A zero Total leaves EX21 at 0 and does not touch Exento or
                                ' Gravado.
                                If .Item("21").Total <> 0 Then
                                    ' The exempt part is the smaller of Total and the cap: with a
                                    ' cap of 1500, Total 187.5 is fully exempt, while Total 2000
                                    ' gives Exento 1500 and Gravado 500.
                                    If tUMA > .Item("21").Total Then
                                        .Item("EX21").Total = .Item("21").Total  'SE OBTIENE EL TOTAL EXENTO DE LA PRIMA VACACIONAL

                                        .Item("PGR1").Total += (.Item("21").Total - tUMA)  'SE ALMACENA EL PAGADO EN EXCESO EN LA PERCEPCION PGR1
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                                    Else
                                        ' This captured path never adds EX21 to EXEN; only the
                                        ' three variant methods do that.
                                        .Item("EX21").Total = tUMA  'SE OBTIENE EL TOTAL EXENTO DE LA PRIMA VACACIONAL

                                        .Item("21").Exento = tUMA
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If
                                End If
                            Else  'CONCEPTO NO CAPTURADO

                                ' For company "003" with category "C" the anniversary method
                                ' always runs, whatever TipoPrimaVacacional says. Other "003"
                                ' categories are not dispatched from here.
                                If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                    Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                End If
                                If mTRABAJADOR.ClaveCompania.Trim <> "003" Then
                                    ' A TipoPrimaVacacional other than "P", "A" or "C" matches no
                                    ' case and leaves concept 21 unchanged.
                                    Select Case gPARAMS02.TipoPrimaVacacional

                                        Case "P" 'proporcional
                                            Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                        Case "A" 'aniversario
                                            Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                        Case "C" ' capturada
                                            Call p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                    End Select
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
    ''' Proportional premium: a percentage of this period's vacation pay (concepts 20 and 20A), or a
    ''' captured figure. Its exempt share is limited by the cap still unused this year, and the
    ''' result is added to EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        With mCONCEPTOS
                            Dim tUMA As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15) 'exento de acuerdo al SM del D.F. (pr informacion del IMSS)

                            If .Item("21").Capturado Then 'SI ESTA CAPTURADO
                                If .Item("21").Cap1 <> 0 Then 'DIAS DE VACACIONES MULTIPLICADOS POR SU SUELDO DIARIO
                                    .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                                ElseIf .Item("21").Cap2 <> 0 Then 'MONTO CAPTURADO DEL IMSS
                                    .Item("21").Total = .Item("21").Cap2
                                ' Cap3 is a percentage of vacation pay: concept 20 at 3000, 20A at
                                ' 0 and Cap3 25 give 750.
                                ElseIf .Item("21").Cap3 <> 0 Then 'PORCENTAJE DE LA PRIMA VACACIONAL DEL TRABAJADOR SOBRE SUELDO + SUELDO VACACIONES
                                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                                Else
                                    .Item("21").Total = 0
                                End If
                            Else  'CONCEPTO NO CAPTURADO
                                ' Uses the worker's own premium percentage, so this method must
                                ' run after concepts 20 and 20A: 3000 × 25 / 100 = 750.
                                .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                                .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                            End If
                            Dim tExento As Double
                            ' With annual totals available, the remaining exemption is the cap
                            ' minus the EX21 already accumulated this year. In the first period of
                            ' the year the full cap applies. Example: cap 1500, accumulated 1200
                            ' leaves 300.
                            If Not mCONCEPTOSANUALES Is Nothing Then
                                Dim OACUMULADO = mCONCEPTOSANUALES.Item("EX21")
                                If mPERIODO.IsAnioInicio Then   'si es el mes de enero
                                    tExento = tUMA
                                Else
                                    ' The values are compared as text, and equal text gives no
                                    ' remaining exemption.
                                    If tUMA.ToString() = OACUMULADO.AcumuladoAnual.ToString Then
                                        tExento = 0
                                    Else
                                        tExento = tUMA - OACUMULADO.AcumuladoAnual
                                    End If
                                End If
                                ' Accumulated exemption above the cap would give a negative
                                ' remainder, so it is clamped to 0.
                                If tExento < 0 Then tExento = 0
                                ' Remaining 300 against Total 750 gives Exento 300 and Gravado
                                ' 450; a remaining 1000 makes all 750 exempt.
                                If tExento > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    If tExento > 0 Then
                                        .Item("EX21").Total = tExento
                                        .Item("21").Exento = tExento
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        .Item("EX21").Total = 0
                                        .Item("21").Exento = 0
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If
                                End If
                            Else
                                ' With no annual collection, the per-period cap applies just as in
                                ' the captured path of p_21_PRIMA_VACACIONAL_.
                                If tUMA > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total  'SE OBTIENE EL TOTAL EXENTO DE LA PRIMA VACACIONAL

                                    .Item("PGR1").Total += (.Item("21").Total - tUMA)  'SE ALMACENA EL PAGADO EN EXCESO EN LA PERCEPCION PGR1
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = tUMA  'SE OBTIENE EL TOTAL EXENTO DE LA PRIMA VACACIONAL

                                    .Item("21").Exento = tUMA
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If


                            ' EXEN accumulates, so one call per period is assumed.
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
    ''' Anniversary premium: pays f_vaca days × SueldoDiario × f_pvaca% only in the window that
    ''' contains the hire anniversary within the fiscal year Ejercicio. The window is the period
    ''' itself or its accumulation month, depending on gPARAMS02.Frecuencia_PrimaVac.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As Cls_Periodo, ByVal mCONCEPTOS As Cls_Collection_Conceptos, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim vaca_anio = 0
        Dim vaca_asig = 0
        Dim tUMA As Double  'exento de acuerdo al SM del D.F. (pr informacion del IMSS)
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        With mCONCEPTOS


                            ' Company "003" with category "S" is redirected to the proportional
                            ' method, and Exit Function skips the EXEN addition at the end,
                            ' because that method adds EXEN itself.
                            If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor = "S" Then
                                Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                Exit Function
                            End If
                            tUMA = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15) 'exento de acuerdo al SM del D.F. (pr informacion del IMSS)

                            ' #12:00:00 AM# is the default Date value, so an unset FechaIngreso
                            ' falls back to FechaAlta.
                            Dim mfechaAlta As Date = CDate(IIf(mTRABAJADOR.FechaIngreso = #12:00:00 AM#, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso))
                            ' A 29 February hire is moved to 28 February when the period's year is
                            ' not a leap year, so the anniversary text below still parses as a
                            ' date.
                            If Not mPERIODO.IsBisiesto And mfechaAlta.Day.ToString = "29" And mfechaAlta.Month.ToString = "2" Then
                                mfechaAlta = mfechaAlta.AddDays(-1)
                            End If
                            ' The anniversary is built as day/month/year text and parsed by CDate
                            ' under the current culture, so it needs day-first date order; the
                            ' month text below relies on the same.
                            Dim fechaEval As String = mfechaAlta.Day.ToString & "/" & mfechaAlta.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim
                            Dim fechaInicial As Date
                            Dim fechaFinal As Date
                            Dim Generar As Boolean = False
                            ' "PA" uses the period's own dates and always generates.
                            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                                fechaInicial = mPERIODO.FechaInicial
                                fechaFinal = mPERIODO.FechaFinal
                                Generar = True
                            End If
                            ' "IM" and "FM" use the whole accumulation month but generate only in
                            ' the period that opens ("IM") or closes ("FM") that month. Any other
                            ' frequency leaves Generar False, so no premium is computed.
                            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                                fechaInicial = CDate("1/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
                                fechaFinal = CDate(mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
                                If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                                    Generar = True
                                End If
                                If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                                    Generar = True
                                End If
                            End If
                            vaca_anio = mTRABAJADOR.f_vaca
                            vaca_asig = mTRABAJADOR.f_pvaca

                            ' All of these must hold: generation allowed, hired before the window
                            ' starts, and the anniversary inside the window. Example: hire
                            ' 10/3/2018 and period 1/3 to 15/3 with "PA" gives the anniversary
                            ' 10/3 of Ejercicio, inside the window, so it pays; a hire on 5/3 of
                            ' the same year fails the first date test.
                            If Generar And mfechaAlta < fechaInicial And fechaInicial <= CDate(fechaEval) And fechaFinal >= CDate(fechaEval) Then

                                Dim ANIOS As Double = Truncate(CDec(DateDiff(DateInterval.Day, mfechaAlta, mPERIODO.FechaInicial.AddMonths(-2)) / 365))
                                ' Example: 12 days × 500 × 25 / 100 = 1500; Cap1 records the 12
                                ' days.
                                .Item("21").Total = (vaca_anio * mTRABAJADOR.SueldoDiario * (vaca_asig / 100))
                                .Item("21").Cap1 = vaca_anio
                                ' For company "009" the Total is turned into a daily share (Cap3 =
                                ' Total / 365) and then replaced by that share times dias_prima.
                                If mTRABAJADOR.ClaveCompania.Trim = "009" Then
                                    .Item("21").Cap3 = .Item("21").Total / 365
                                    Dim dias_prima As Integer

                                    dias_prima = CInt(DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(mfechaAlta.Day.ToString & "/" & mfechaAlta.Month.ToString & "/" & Date.Now.Year)) And mPERIODO.FechaFinal >= CDate(mfechaAlta.Day.ToString & "/" & mfechaAlta.Month.ToString & "/" & Date.Now.Year))
                                    .Item("21").Total = .Item("21").Cap3 * dias_prima
                                End If
                                Dim tExento As Double
                                ' Same remaining-annual-exemption logic as the proportional
                                ' method, with the text comparison trimmed here.
                                If Not mCONCEPTOSANUALES Is Nothing Then
                                    Dim OACUMULADO = mCONCEPTOSANUALES.Item("EX21")
                                    If mPERIODO.IsAnioInicio Then 'si es el mes de enero
                                        tExento = tUMA
                                    Else
                                        If tUMA.ToString().Trim = OACUMULADO.AcumuladoAnual.ToString.Trim Then
                                            tExento = 0
                                        Else
                                            tExento = tUMA - OACUMULADO.AcumuladoAnual
                                        End If
                                    End If
                                    If tExento < 0 Then tExento = 0
                                    If tExento > .Item("21").Total Then
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        If tExento > 0 Then
                                            .Item("EX21").Total = tExento
                                            .Item("21").Exento = tExento
                                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                        ElseIf tExento = 0 Then
                                            .Item("EX21").Total = 0
                                            .Item("21").Exento = 0
                                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                        End If
                                    End If
                                Else
                                    ' Without annual totals, the part above the cap is taxed and
                                    ' added to PGR1: Total 2000 with cap 1500 gives Exento 1500,
                                    ' Gravado 500 and PGR1 + 500.
                                    If .Item("21").Total > tUMA Then
                                        .Item("EX21").Total = tUMA  'SE OBTIENE EL TOTAL EXENTO DE LA PRIMA VACACIONAL

                                        .Item("PGR1").Total += (.Item("21").Total - tUMA)  'SE ALMACENA EL PAGADO EN EXCESO EN LA PERCEPCION PGR1
                                        .Item("21").Exento = tUMA
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        .Item("EX21").Total = .Item("21").Total  'SE OBTIENE EL TOTAL EXENTO DE LA PRIMA VACACIONAL

                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If
                                End If


                            End If
                            ' Runs even when nothing was generated, adding whatever EX21 already
                            ' holds to EXEN.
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
    ''' Captured premium: only a captured concept gets a new Total, either Cap1 days × SueldoDiario
    ''' × f_pvaca% (with f_pvaca stored in Cap2) or the amount in Cap3. An uncaptured concept keeps
    ''' its Total, but its exemption is still recomputed and added to EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try


            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        With mCONCEPTOS
                            Dim tUMA As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15) 'exento de acuerdo al SM del D.F. (pr informacion del IMSS)

                            If .Item("21").Capturado Then 'SI ESTA CAPTURADO
                                If .Item("21").Cap1 <> 0 Then 'DIAS DE VACACIONES MULTIPLICADOS POR SU SUELDO DIARIO
                                    .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                    .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                                Else
                                    .Item("21").Total = .Item("21").Cap3
                                End If
                            End If
                            Dim tExento As Double
                            If Not mCONCEPTOSANUALES Is Nothing Then
                                Dim OACUMULADO = mCONCEPTOSANUALES.Item("EX21")
                                If mPERIODO.IsAnioInicio Then 'si es el mes de enero
                                    tExento = tUMA
                                Else
                                    ' There is no text-equality test here; the clamp below turns
                                    ' any excess over the cap into 0.
                                    tExento = tUMA - OACUMULADO.AcumuladoAnual
                                End If
                                If tExento < 0 Then tExento = 0
                                If tExento > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    If tExento > 0 Then
                                        .Item("EX21").Total = tExento
                                        .Item("21").Exento = tExento
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        .Item("EX21").Total = 0
                                        .Item("21").Exento = 0
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If
                                End If
                            Else
                                If tUMA > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total  'SE OBTIENE EL TOTAL EXENTO DE LA PRIMA VACACIONAL

                                    .Item("PGR1").Total += (.Item("21").Total - tUMA)  'SE ALMACENA EL PAGADO EN EXCESO EN LA PERCEPCION PGR1
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = tUMA  'SE OBTIENE EL TOTAL EXENTO DE LA PRIMA VACACIONAL

                                    .Item("21").Exento = tUMA
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If


                            ' Adds EX21 into EXEN, as the other variants do.
                            .Item("EXEN").Total += .Item("EX21").Total
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function


#End Region
#Region " CONCEPTO 21A : PRIMA VACACIONAL EJERCICIO ANTERIOR "
    ''' <summary>
    ''' Concept 21A takes the captured Cap1 amount as Total and counts it as fully taxed. When not
    ''' captured, Total is left as it was and is still added to PGR1.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("21A").Capturado Then
                    .Item("21A").Total = .Item("21A").Cap1
                Else
                End If
                .Item("PGR1").Total += .Item("21A").Total

                'INFORMACION DEL IMSS
                .Item("21A").Exento = 0.0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region " CONCEPTO 22 : PREMIO A LA PRODUCTIVIDAD "
    ''' <summary>
    ''' Uses the first nonzero of Cap1, Cap2 and Cap3 without checking Capturado. If all three are
    ''' zero, Total keeps its earlier value and that value is still added to PGR1.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then 'MONTO 
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If
                .Item("PGR1").Total += .Item("22").Total

                'INFORMACION DEL IMSS
                .Item("22").Exento = 0.0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento



            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function
#End Region
#Region " CONCEPTO 23 : GRATIFICACION 10 MAYO "
    ''' <summary>
    ''' Like concept 21A: the captured Cap1 becomes Total, fully taxed and added to PGR1; an
    ''' uncaptured concept keeps its previous Total.
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("23").Capturado Then   'SI ESTA CAPTURADO
                    .Item("23").Total = .Item("23").Cap1
                Else
                End If
                .Item("PGR1").Total += .Item("23").Total

                'INFORMACION DEL IMSS
                .Item("23").Exento = 0.0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region " CONCEPTO 24 : DESCUENTO PAGO EN EXCESO "
    ''' <summary>
    ''' Stores the captured amount as a negative Total, so Cap1 200 gives Total and Gravado of -200.
    ''' This concept is not added to PGR1.
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("24").Capturado Then 'SI ESTA CAPTURADO
                    .Item("24").Total = .Item("24").Cap1 * -1
                Else
                End If

                'INFORMACION DEL IMSS
                .Item("24").Exento = 0.0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region " CONCEPTO 25 : INCENTIVO "
    ''' <summary>
    ''' Same first-nonzero rule over Cap1, Cap2 and Cap3 as concept 22, fully taxed and added to
    ''' PGR1.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("25").Cap1 <> 0 Then
                    .Item("25").Total = .Item("25").Cap1
                ElseIf .Item("25").Cap2 <> 0 Then 'MONTO 
                    .Item("25").Total = .Item("25").Cap2
                ElseIf .Item("25").Cap3 <> 0 Then
                    .Item("25").Total = .Item("25").Cap3
                End If
                .Item("PGR1").Total += .Item("25").Total

                'INFORMACION DEL IMSS
                .Item("25").Exento = 0.0
                .Item("25").Gravado = .Item("25").Total - .Item("25").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function

#End Region
#Region " CONCEPTO 27 : AYUDA DE RENTA "
    ''' <summary>
    ''' Concept 27 prorates a captured monthly amount by the days actually paid. The divisor is 30
    ''' for company "008", 15 for category "C", and otherwise the number of days in the month of
    ''' FechaInicial.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        Dim diasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim tDias As Double =
                        .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total

                        ' Paid days are DVIG + DVAC + SEPD + DPEND minus DIASF, DIASP and DIASS;
                        ' 15 paid days with 1 absence leaves 14.
                        tDias = (tDias - (.Item("DIASF").Total + .Item("DIASP").Total + .Item("DIASS").Total)) 'RESTA DE FALTAS Y SUSPENSIONES

                        If .Item("27").Capturado Then
                            If mTRABAJADOR.ClaveCompania.Trim = "008" Then
                                ' Example: Cap1 3000 / 30 × 14 days = 1400.
                                .Item("27").Total = (.Item("27").Cap1 / 30) * tDias
                            Else
                                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                    .Item("27").Total = (.Item("27").Cap1 / 15) * tDias
                                Else
                                    .Item("27").Total = (.Item("27").Cap1 / diasMes) * tDias
                                End If

                            End If
                        End If

                        ' An uncaptured concept keeps its earlier Total, which is still added to
                        ' PGR1.
                        .Item("PGR1").Total += .Item("27").Total

                        'INFORMACION DEL IMSS
                        .Item("27").Exento = 0.0
                        .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function
#End Region
#End Region
End Class
