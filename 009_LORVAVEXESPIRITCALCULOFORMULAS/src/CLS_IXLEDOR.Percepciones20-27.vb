' Computes the income concepts for vacation pay, the vacation premium and several captured bonuses
' for one worker in one payroll period, writing results into the concept collection by key. Each
' method reads captured inputs (Capturado, Cap1, Cap2, Cap3) or day counters such as DVAC, DNOM
' and DPEND, sets Total, then splits it into Exento and Gravado. Most methods add their total to
' the shared PGR1 accumulator, and the premium variants also add EX21 to EXEN, so every concept
' should be computed once per run. Order matters: p_20A writes concept 21's Cap1 and Capturado,
' and the proportional premium reads the 20 and 20A totals. Every method catches its own
' exceptions and shows a message box, so a failure leaves the collection partly updated.
Imports LORVAVEX.ESPIRIT.CLASES
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_IXLEDOR
    Implements I_FORMULARIO


#Region "INGRESOS"

    ''' <summary>
    ''' Vacation pay as days times daily wage. Captured: Cap1 days win over a Cap2 fixed amount. Not
    ''' captured: the DVAC day counter is used. For example, 6 days at a daily wage of 500 gives
    ''' 3000. The result is fully taxable and is added to PGR1.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20").Capturado = True Then
                        If .Item("20").Cap1 <> 0 Then
                            ' Copies the captured days into DVAC so later day-based concepts see
                            ' the same vacation days.
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    Else
                        ' If DVAC is zero or negative, Total is left as it was before the call.
                        If .Item("DVAC").Total > 0 Then
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                            .Item("20").Cap1 = .Item("DVAC").Total
                        End If
                    End If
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
    ''' Proportional vacation pay for each payroll day. The vacation-days factor is looked up in
    ''' dbTIPOSINTEGRACION by worker type and seniority, then applied to payroll and pending days.
    ''' With 12 vacation days, the factor is 12/365 ≈ 0.03288. For 15 payroll days plus 1 extra day
    ''' at a daily wage of 500, this gives 0.03288 × 16 × 500 ≈ 263.01.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim dias_mes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim integracionRows() As DataRow
                        Dim porcentaje_prima As Double, antiguedad As Integer
                        Dim proporcionnomina As Integer = 0

                        ' One extra day is paid only in a 31-day month, on a month-end period
                        ' whose category starts with Q, for a worker type starting with C, when
                        ' PagoConfianza is on. All five conditions must hold.
                        If dias_mes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                            proporcionnomina = 1
                        End If
                        ' Completed years of service, plus 1. For example, hired in December 2020
                        ' with the period ending in January 2021, this gives 0 + 1 = 1.
                        antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        ' Single quotes in the worker type are doubled so the DataTable filter
                        ' expression still parses. Seniority is compared as a quoted value.
                        integracionRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & antiguedad & "'")
                        porcentaje_prima = 0
                        ' With no matching row the factor stays 0, so concept 20A totals 0 and
                        ' concept 21 receives a factor of 0.
                        If integracionRows.Length > 0 Then

                            Dim dias_vacaciones As Integer = integracionRows(0).Item("dias_vacaciones")
                            Dim porcentaje_primaValor As Double = integracionRows(0).Item("porcentaje_prima")
                            ' The factor is the yearly vacation days spread over 365 days. The
                            ' row's premium percentage is read but not used in the factor.
                            porcentaje_prima = dias_vacaciones / 365
                        End If
                        '_______________________Capturar Factor de Integracion___________________________
                        .Item("21").Cap1 = porcentaje_prima
                        ' Marks concept 21 as captured with this factor as Cap1. Any premium
                        ' method run afterwards takes its captured branch and multiplies Cap1 by
                        ' the daily wage and f_pvaca.
                        .Item("21").Capturado = True
                        .Item("20A").Cap1 = porcentaje_prima
                        ' Unlike p_20_VACACIONES_, this total is not added to PGR1.
                        .Item("20A").Total = porcentaje_prima * (.Item("DNOM").Total + .Item("DPEND").Total + proporcionnomina) * mTRABAJADOR.SueldoDiario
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
    ''' Entry point for the vacation premium. A captured premium is computed here. Otherwise the
    ''' work is sent to the proportional, anniversary or captured variant according to company and
    ''' parameters.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim dbSALARIOMINIMODF As Double
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        With mCONCEPTOS
                            ' The exempt ceiling is 15 days of the daily UMA when the concept's
                            ' Exento_UMA flag is set, otherwise 15 days of the configured minimum
                            ' wage. IIf evaluates both products either way.
                            dbSALARIOMINIMODF = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            ' Captured amount: Cap1 days times daily wage times the f_pvaca
                            ' percentage, else the Cap2 amount, else 0. For example, 6 days × 500
                            ' × 25/100 = 750. This path sets EX21 but does not add it to EXEN,
                            ' unlike the variants.
                            If .Item("21").Capturado = True Then
                                'PRIMA VACACIONAL CAPTURADA
                                If .Item("21").Cap1 <> 0 Then
                                    .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                                ElseIf .Item("21").Cap2 <> 0 Then
                                    .Item("21").Total = .Item("21").Cap2
                                Else
                                    .Item("21").Total = 0
                                End If
                                .Item("EX21").Total = 0
                                If .Item("21").Total <> 0 Then
                                    'PRIMA VACACIONAL EXENTA
                                    If dbSALARIOMINIMODF > .Item("21").Total Then
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("PGR1").Total += (.Item("21").Total - dbSALARIOMINIMODF)
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                                    Else
                                        .Item("EX21").Total = dbSALARIOMINIMODF
                                        .Item("21").Exento = dbSALARIOMINIMODF
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If
                                    'FIN PRIMA VACACIONAL EXENTA                               
                                End If
                            Else
                                ' Company 003 uses the anniversary method only for category C. For
                                ' company 003 with any other category, the non-captured path
                                ' computes nothing.
                                If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                End If
                                ' Any TipoPrimaVacacional other than P, A or C leaves concept 21
                                ' untouched.
                                If mTRABAJADOR.ClaveCompania.Trim <> "003" Then
                                    'CALCULO DE PRIMA VACACIONAL DEL TRABAJADOR
                                    'EL CALCULO DE LA PRIMA DEPENDE DE LA CONFIGURACION DE LOS PARAMETROS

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
    ''' Premium computed as a percentage of the vacation pay in 20 and 20A, so both must already be
    ''' computed. The exempt part is limited by what remains of the yearly ceiling in the annual
    ''' collection.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim dbExentoPeriodo As Double
        Dim ConceptoEX As CLS_CONCEPTO

        Dim dbSALARIOMINIMODF As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        With mCONCEPTOS
                            dbSALARIOMINIMODF = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            ' Captured: Cap1 days × wage × f_pvaca, else the Cap2 amount, else
                            ' Cap3 percent of 20 plus 20A. Not captured: f_pvaca percent of 20
                            ' plus 20A, with the vacation days or factors of both summed into
                            ' Cap1.
                            If .Item("21").Capturado = True Then
                                'SI LA PRIMA DE VACACIONES ESTA CAPTURADA
                                If .Item("21").Cap1 <> 0 Then
                                    .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                                ElseIf .Item("21").Cap2 <> 0 Then
                                    .Item("21").Total = .Item("21").Cap2
                                ElseIf .Item("21").Cap3 <> 0 Then
                                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                                Else
                                    .Item("21").Total = 0
                                End If
                            Else
                                'SI LA PRIMA DE VACACIONES SE CALCULA CON PORCENTAJE
                                .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                                .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1

                            End If

                            'CALCULO DE EXENTO DE LA PRIMA DE VACACIONES, PROPORCIONAL COMPLETO O FIN DE AÑO
                            If Not mCONCEPTOSANUALES Is Nothing Then
                                ' With annual accumulations, the whole ceiling is available on the
                                ' first period of the year. Later periods get the ceiling minus
                                ' the EX21 already exempted this year.
                                ConceptoEX = mCONCEPTOSANUALES.Item("EX21")
                                If mPERIODO.IsAnioInicio Then
                                    dbExentoPeriodo = dbSALARIOMINIMODF
                                Else

                                    ' The two values are compared as text, so only an exact
                                    ' textual match yields 0 remaining. Otherwise the difference
                                    ' is used, and a negative result is clamped to 0 below.
                                    If dbSALARIOMINIMODF.ToString = ConceptoEX.AcumuladoAnual.ToString Then
                                        dbExentoPeriodo = 0
                                    Else
                                        dbExentoPeriodo = dbSALARIOMINIMODF - ConceptoEX.AcumuladoAnual
                                    End If
                                End If
                                'validar si es negativo ponerlo a cero

                                If dbExentoPeriodo < 0 Then dbExentoPeriodo = 0
                                ' The exempt part is the smaller of the premium and the remaining
                                ' ceiling. For example, with 500 remaining, a premium of 800 gives
                                ' 500 exempt and 300 taxable, while a premium of 400 is fully
                                ' exempt.
                                If dbExentoPeriodo > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                ElseIf dbExentoPeriodo > 0 Then
                                    .Item("EX21").Total = dbExentoPeriodo
                                    .Item("21").Exento = dbExentoPeriodo
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = 0
                                    .Item("21").Exento = 0
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If

                            Else 'Calculo sin ingrsos anuales
                                ' Without annual data the full ceiling is applied to this period
                                ' alone, as in the captured branch of p_21_PRIMA_VACACIONAL_.
                                If dbSALARIOMINIMODF > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("PGR1").Total += (.Item("21").Total - dbSALARIOMINIMODF)
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = dbSALARIOMINIMODF
                                    .Item("21").Exento = dbSALARIOMINIMODF
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If
                            ' The exempt amount of this period is added to the shared EXEN total.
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
    ''' Pays the full yearly premium once, in the period or month that contains the worker's hiring
    ''' anniversary. Outside that window concept 21 is not recalculated, but the existing EX21 is
    ''' still added to EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim dbEXENTOPERIODO As Double
        Dim ConceptoEX As CLS_CONCEPTO

        Dim numero_vacaciones As Integer = 0
        Dim porcentaje_prima As Integer = 0
        Dim dbSALARIOMINIMODF As Double
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' Company 003 with category S is handled by the proportional method
                        ' instead, and nothing further runs here.
                        If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor = "S" Then
                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        Else

                            dbSALARIOMINIMODF = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            Dim fechaingreso As Date, diaaniveraio As String
                            ' When FechaIngreso holds the default Date value, the registration
                            ' date FechaAlta is used as the hiring date.
                            fechaingreso = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                            ' A 29 February hiring date is moved to 28 February in non-leap years
                            ' so the anniversary string below is a valid date.
                            If Not mPERIODO.IsBisiesto And fechaingreso.Day.ToString = "29" And fechaingreso.Month.ToString = "2" Then
                                fechaingreso = fechaingreso.AddDays(-1)
                            End If
                            ' The anniversary in the fiscal year is built as a day/month/year
                            ' string and later parsed with CDate. CDate follows the current
                            ' culture, so a day-first date format is expected.
                            diaaniveraio = fechaingreso.Day.ToString & "/" & fechaingreso.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim
                            Dim dpafechaini As Date, dpafechafin As Date
                            Dim bprimavac As Boolean = False
                            ' Frequency PA tests the anniversary against the period's own dates,
                            ' and every period is eligible.
                            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                                dpafechaini = mPERIODO.FechaInicial
                                dpafechafin = mPERIODO.FechaFinal
                                bprimavac = True

                            End If
                            ' Frequencies IM and FM test the anniversary against the whole
                            ' accumulation month. The premium is paid only in the month's first
                            ' period for IM, or its last period for FM.
                            If (gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM") Then

                                ' Both month bounds are also built as day-first strings, and
                                ' converted to Date on assignment.
                                dpafechaini = "1/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                                dpafechafin = mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                                If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then bprimavac = True
                                If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then bprimavac = True
                            End If
                            'PRIMA VACACIONAL EN ANIVERSARIO
                            numero_vacaciones = mTRABAJADOR.f_vaca
                            porcentaje_prima = mTRABAJADOR.f_pvaca
                            ' Pays only when the worker was hired before the window starts and the
                            ' anniversary falls inside the window. For example, with a 1–15 March
                            ' window, a hiring date of 10 March of an earlier year qualifies.
                            If bprimavac = True And fechaingreso < dpafechaini And dpafechaini <= CDate(diaaniveraio) And dpafechafin >= CDate(diaaniveraio) Then
                                Dim v_antiguedad As Double = Decimal.Truncate((DateAndTime.DateDiff(DateInterval.Day, fechaingreso, mPERIODO.FechaInicial.AddMonths(-2))) / 365)
                                ' Full premium: yearly vacation days f_vaca × daily wage × f_pvaca
                                ' percent. Cap1 keeps the days for display.
                                .Item("21").Total = numero_vacaciones * mTRABAJADOR.SueldoDiario * (porcentaje_prima / 100)
                                .Item("21").Cap1 = numero_vacaciones

                                '-------------------------------------------------------------------------------
                                If (mTRABAJADOR.ClaveCompania.Trim = "009") Then
                                    ' For company 009, Cap3 keeps the premium per calendar day,
                                    ' and the total is rescaled by a day count computed next.
                                    .Item("21").Cap3 = (.Item("21").Total / 365)

                                    Dim dias_trabajados As Integer = DateAndTime.DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(fechaingreso.Day.ToString & "/" & fechaingreso.Month.ToString & "/" & Date.Now.Year)) And (mPERIODO.FechaFinal >= CDate(fechaingreso.Day.ToString & "/" & fechaingreso.Month.ToString & "/" & Date.Now.Year))
                                    .Item("21").Total = .Item("21").Cap3 * dias_trabajados
                                End If

                                '-------------------------------------------------------------------------------
                                If Not mCONCEPTOSANUALES Is Nothing Then
                                    ConceptoEX = mCONCEPTOSANUALES.Item("EX21")
                                    If mPERIODO.IsAnioInicio Then
                                        dbEXENTOPERIODO = dbSALARIOMINIMODF
                                    Else
                                        If dbSALARIOMINIMODF.ToString.Trim = ConceptoEX.AcumuladoAnual.ToString.Trim Then
                                            dbEXENTOPERIODO = 0
                                        Else
                                            dbEXENTOPERIODO = dbSALARIOMINIMODF - ConceptoEX.AcumuladoAnual
                                        End If

                                    End If
                                    'validar si es negativo ponerlo a cero

                                    If dbEXENTOPERIODO < 0 Then dbEXENTOPERIODO = 0
                                    ' The exempt part is the smaller of the premium and the
                                    ' remaining ceiling, and the rest is taxable.
                                    If dbEXENTOPERIODO > .Item("21").Total Then
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                                    ElseIf dbEXENTOPERIODO > 0 Then
                                        .Item("EX21").Total = dbEXENTOPERIODO
                                        .Item("21").Exento = dbEXENTOPERIODO
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    ElseIf dbEXENTOPERIODO = 0 Then
                                        .Item("EX21").Total = 0
                                        .Item("21").Exento = 0
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If
                                Else
                                    ' Without annual data, any excess over the ceiling is added to
                                    ' PGR1 as taxable income.
                                    If .Item("21").Total > dbSALARIOMINIMODF Then
                                        .Item("EX21").Total = dbSALARIOMINIMODF
                                        .Item("PGR1").Total += (.Item("21").Total - dbSALARIOMINIMODF)
                                        .Item("21").Exento = dbSALARIOMINIMODF
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If

                                End If
                            End If
                            ' Runs whether or not the premium was paid in this period, so EXEN
                            ' always receives the current EX21 value.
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
    ''' Premium from captured values only. Cap1 days are multiplied by wage and f_pvaca, and f_pvaca
    ''' is stored in Cap2. Otherwise Cap3 is taken as the complete amount. When concept 21 is not
    ''' captured, its existing Total is kept and only the exempt split is recomputed.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim dbEXENTOPERIODO As Double
        Dim ConceptoEX As CLS_CONCEPTO

        Dim dbSALARIOMINIMODF As Double
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        dbSALARIOMINIMODF = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                        ' A nonzero Cap1 means captured days. Otherwise Cap3 is read as a finished
                        ' amount.
                        If .Item("21").Capturado = True Then
                            'PRIMA VACACIONAL CAPTURADA PROPORCIONAL
                            If .Item("21").Cap1 <> 0 Then
                                .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                            Else
                                'PRIMA VACACIONAL CAPTURADA COMPLETA
                                .Item("21").Total = .Item("21").Cap3

                            End If
                        End If
                        ' Remaining ceiling equals ceiling minus EX21 accumulated this year, or
                        ' the full ceiling on the first period of the year, clamped at 0. The
                        ' exempt part is the smaller of that value and the premium.
                        If Not mCONCEPTOSANUALES Is Nothing Then
                            'PRIMA VACACIONAL EXENTA ACUMULADOS'
                            ConceptoEX = mCONCEPTOSANUALES.Item("EX21")
                            If mPERIODO.IsAnioInicio Then
                                dbEXENTOPERIODO = dbSALARIOMINIMODF
                            Else
                                ' Unlike the other variants, there is no textual equality test
                                ' here, so an exact match gives 0 by subtraction.
                                dbEXENTOPERIODO = dbSALARIOMINIMODF - ConceptoEX.AcumuladoAnual
                            End If
                            'validar si es negativo ponerlo a cero

                            If dbEXENTOPERIODO < 0 Then dbEXENTOPERIODO = 0
                            If dbEXENTOPERIODO > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            ElseIf dbEXENTOPERIODO > 0 Then
                                .Item("EX21").Total = dbEXENTOPERIODO
                                .Item("21").Exento = dbEXENTOPERIODO
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = 0
                                .Item("21").Exento = 0
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If

                        Else
                            'PRIMA VACACIONAL EXENTA SIN ACUMULADOS'
                            If dbSALARIOMINIMODF > .Item("21").Total Then
                                ' Same fallback as the other variants when no annual data is
                                ' passed: the full ceiling applies to this period alone.
                                .Item("EX21").Total = .Item("21").Total
                                .Item("PGR1").Total += (.Item("21").Total - dbSALARIOMINIMODF)
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = dbSALARIOMINIMODF
                                .Item("21").Exento = dbSALARIOMINIMODF
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If

                        ' Adds this period's exempt premium to the shared EXEN accumulator.
                        .Item("EXEN").Total += .Item("EX21").Total
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Premium for the previous fiscal year, taken from Cap1 when captured. It is fully taxable and
    ''' added to PGR1.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' When not captured, the existing Total is kept and still added to PGR1.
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
    ''' Productivity bonus: the first nonzero of Cap1, Cap2 or Cap3 becomes the total. If all three
    ''' are 0, the previous Total is kept. The result is fully taxable and added to PGR1.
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
    ''' Captured Cap1 amount becomes the total, which is fully taxable and added to PGR1. When not
    ''' captured, the existing Total is used.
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
    ''' Stored as a negative amount so it reduces pay. For example, a Cap1 of 200 gives a Total of
    ''' -200. It is not added to PGR1.
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' When not captured, Total keeps its previous value.
                If .Item("24").Capturado Then .Item("24").Total = .Item("24").Cap1 * -1
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Incentive: the first nonzero of Cap1, Cap2 or Cap3 becomes the total. If all three are 0,
    ''' the previous Total is kept. The result is fully taxable and added to PGR1.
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
    ''' Rent aid: a captured monthly amount prorated by days actually paid. It is fully taxable and
    ''' added to PGR1.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim dias_mes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim dias As Double
                        ' Paid days are valid days plus vacation, SEPD and pending days, minus the
                        ' DIASF, DIASP and DIASS counters.
                        dias = CDbl(.Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total)
                        dias -= CDbl(.Item("DIASF").Total + .Item("DIASP").Total + .Item("DIASS").Total)
                        If .Item("27").Capturado Then
                            ' The daily rate divides the monthly amount by 30 for company 008, by
                            ' 15 for category C, and otherwise by the number of days in the
                            ' period's starting month. For example, 3000 over a 31-day month for
                            ' 15 paid days gives about 1451.61.
                            If mTRABAJADOR.ClaveCompania.Trim = "008" Then
                                .Item("27").Total = .Item("27").Cap1 / 30 * dias

                            ElseIf mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                .Item("27").Total = .Item("27").Cap1 / 15 * dias
                            Else

                                .Item("27").Total = .Item("27").Cap1 / dias_mes * dias
                            End If

                        End If
                        ' When not captured, the existing Total is still added to PGR1 and treated
                        ' as taxable.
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
#End Region
End Class
