' Computes payroll perception concepts for vacation pay, proportional vacation, vacation premium
' and several captured bonuses, and writes each result into the shared concept collection as
' Total, Exento and Gravado. Each method reads captured inputs (Cap1 to Cap3, Capturado) or day
' counts held in other concepts, and most add their total into the running PGR1 amount, while the
' premium helpers add the exempt part, kept in EX21, to EXEN. Order matters: the premium methods
' read the totals of concepts 20 and 20A, and p_20A marks concept 21 as captured, so both vacation
' methods must run first. Every method catches its own exceptions, shows the method name with the
' message and returns no value, leaving any concepts already written in place.
Imports System.Data.OleDb
Imports ConsoftCore
Imports ConsoftLogic

Partial Public Class CLS_DRATAVO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Vacation pay (concept 20). A captured Cap1 is a day count paid at the daily wage and copied
    ''' into DVAC.Cap1. Without capture, the DVAC day total drives the amount, so 6 days at a daily
    ''' wage of 500 gives 3000 with Cap1 = 6. When neither applies, Total keeps whatever value it
    ''' already had. The whole amount is taxed.
    ''' </summary>
    Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try


            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20").Capturado Then
                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = (.Item("20").Cap1) * mTRABAJADOR.SueldoDiario
                            ' Mirrors the captured day count into DVAC.Cap1 so the day concept and
                            ' the pay concept carry the same figure.
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            ' A captured Cap1 of zero means Cap2 is taken directly as the amount,
                            ' and DVAC.Cap1 is left as it was.
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    Else
                        If .Item("DVAC").Total > 0 Then
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                            .Item("20").Cap1 = .Item("DVAC").Total
                        End If
                    End If

                    ' The addition sits after the branch, so a total left from before this call is
                    ' also added to PGR1, and calling the method twice in one run adds it twice.
                    .Item("PGR1").Total += .Item("20").Total


                    ' Vacation pay is treated as fully taxed: Exento is fixed at zero, so Gravado
                    ' equals Total.
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Proportional vacation (20A): the vacation-days entitlement for the worker's current year of
    ''' service becomes a per-day fraction that is paid on the days of this period. A table value of
    ''' 12 days gives 12/365 ≈ 0.0329. With 15 DNOM days, 0 DPEND and one extra day from D31, that
    ''' gives 0.0329 × 16 × 500 ≈ 263.01 at a daily wage of 500.
    ''' </summary>
    Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO

                        Dim _3mismoemp As Integer
                        Dim _dias As DataRow()
                        Dim _antiguedad As Double

                        Dim DiasMes31 As Integer
                        Dim D31 As Integer = 0
                        ' The month length comes from the period's start date, so a period
                        ' spanning two months is judged by its first month.
                        DiasMes31 = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        ' D31 adds one day to the base only when all five tests hold: the start
                        ' month has 31 days, the period's Categoria starts with "Q", the period
                        ' closes the month, the worker type starts with "C" and PagoConfianza is
                        ' on. VB's And evaluates every operand, so TipoTrabajador is trimmed even
                        ' when an earlier test already failed.
                        If DiasMes31 = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And (Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C") And gPARAMS02.PagoConfianza Then
                            D31 = 1
                        End If

                        ' The completed years of service, plus one, give the year of service being
                        ' worked. A year counts as completed only once the hire anniversary is
                        ' reached.
                        _3mismoemp = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        ' The filter matches the trimmed worker type and the year of service,
                        ' which is concatenated into the filter as text, and only the first
                        ' matching row is used. With no match the fraction stays zero, so 20A and
                        ' the Cap1 of 21 both become zero.
                        _dias = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & _3mismoemp & "'")
                        _antiguedad = 0

                        If _dias.Length > 0 Then
                            ' dias_vacaciones is assigned to an Integer, so a fractional value in
                            ' the row would be rounded.
                            Dim _diasVACinst As Integer = _dias(0).Item("dias_vacaciones")
                            Dim _primasinst As Double = _dias(0).Item("porcentaje_prima")
                            ' VB's / always divides in floating point, so 12/365 keeps its
                            ' fraction instead of truncating to zero.
                            _antiguedad = _diasVACinst / 365
                        End If

                        ' Writes the same fraction into concept 21 and sets Capturado. A later
                        ' p_21_PRIMA_VACACIONAL_ or p_21_PRIMA_VACACIONAL_PROPORCIONAL_ in the
                        ' same run therefore takes its captured branch and multiplies this
                        ' fraction, not a day count, by the daily wage and f_pvaca.
                        mCONCEPTOS.Item("21").Cap1 = _antiguedad
                        mCONCEPTOS.Item("21").Capturado = True


                        mCONCEPTOS.Item("20A").Cap1 = _antiguedad
                        ' The base is DNOM plus DPEND days plus D31, scaled by the fraction and
                        ' the daily wage. Exento is zero and the full amount is Gravado, and
                        ' unlike concept 20 nothing is added to PGR1 here.
                        mCONCEPTOS.Item("20A").Total = (_antiguedad * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + D31)) * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS.Item("20A").Exento = 0
                        mCONCEPTOS.Item("20A").Gravado = mCONCEPTOS.Item("20A").Total

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Entry point for the vacation premium (concept 21). Captured input is settled here: Cap1 is a
    ''' day count paid at the daily wage times the f_pvaca percentage, Cap2 is a fixed amount, and
    ''' both zero gives zero. Otherwise the automatic route picks a helper by company code and the
    ''' TipoPrimaVacacional parameter.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES

                            Dim LimiteExentoPV As Double
                            ' The exempt cap is 15 daily units, taken from UMA_Diario when the
                            ' concept's Exento_UMA flag is set and from SalarioMinimoDf otherwise,
                            ' so a daily value of 100 gives 1500. IIf evaluates both products on
                            ' every call.
                            LimiteExentoPV = IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                            If mCONCEPTOS.Item("21").Capturado Then
                                'CAPTURA
                                If mCONCEPTOS.Item("21").Cap1 <> 0 Then
                                    ' For example, Cap1 = 10, SueldoDiario = 500 and f_pvaca = 25
                                    ' give 10 × 500 × 0.25 = 1250.
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                                ElseIf mCONCEPTOS.Item("21").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap2
                                Else
                                    mCONCEPTOS.Item("21").Total = 0
                                End If

                                ' EX21 is cleared first so that a zero Total leaves no earlier
                                ' exempt figure. In this captured route the cap is applied per
                                ' call without reading the annual accumulation, and EXEN is not
                                ' updated.
                                mCONCEPTOS.Item("EX21").Total = 0
                                If mCONCEPTOS.Item("21").Total <> 0 Then
                                    ' With a cap of 1500, a total of 1250 is fully exempt, while a
                                    ' total of 2000 splits into 1500 exempt and 500 taxed. A total
                                    ' equal to the cap takes the partial branch, which gives the
                                    ' same split.
                                    If LimiteExentoPV > mCONCEPTOS.Item("21").Total Then
                                        'TOTALMENTE EXENTO

                                        mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total

                                        mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                    Else
                                        'PARCIALMENTE EXENTO
                                        mCONCEPTOS.Item("EX21").Total = LimiteExentoPV

                                        mCONCEPTOS.Item("21").Exento = LimiteExentoPV
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                    End If
                                End If

                            Else
                                'AUTOMATICO
                                If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                    Call Me.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                End If
                                If mTRABAJADOR.ClaveCompania.Trim <> "003" Then
                                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                                        Call Me.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                                        Call Me.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                                        Call Me.p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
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
    ''' Proportional premium: the percentage f_pvaca is applied to the vacation pay already computed
    ''' in 20 and 20A, and the exempt part is then limited by what remains of the yearly cap. p_20
    ''' and p_20A must run first, since their Total and Cap1 are read here.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            'mCONCEPTOS -> conceptos del periodo a calcular
            'mCONCEPTOSANUALES -> conceptos acumulados en el simulador()

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES

                            '.....................................................ver si rebasó el límite exento
                            Dim LimiteExentoPV As Double

                            LimiteExentoPV = IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)


                            If mCONCEPTOS.Item("21").Capturado Then
                                'CAPTURA
                                If mCONCEPTOS.Item("21").Cap1 <> 0 Then
                                    ' The captured options are checked in order and the first
                                    ' nonzero one wins: Cap1 as days at the daily wage and
                                    ' f_pvaca, Cap2 as a fixed amount, then Cap3 as a percentage
                                    ' of the 20 plus 20A vacation pay.
                                    mCONCEPTOS.Item("21").Total = (mCONCEPTOS.Item("21").Cap1) * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                                ElseIf mCONCEPTOS.Item("21").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("21").Total = (mCONCEPTOS.Item("21").Cap2)
                                ElseIf mCONCEPTOS.Item("21").Cap3 <> 0 Then
                                    ' For example, 20 = 3000, 20A = 263 and Cap3 = 25 give 3263 ×
                                    ' 0.25 = 815.75.
                                    mCONCEPTOS.Item("21").Total = (mCONCEPTOS.Item("20").Total + mCONCEPTOS.Item("20A").Total) * (mCONCEPTOS.Item("21").Cap3 / 100)
                                Else
                                    mCONCEPTOS.Item("21").Total = 0
                                End If



                            Else
                                'AUTOMATICO
                                mCONCEPTOS.Item("21").Total = (mCONCEPTOS.Item("20").Total + mCONCEPTOS.Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                                ' The automatic total is f_pvaca percent of 20 plus 20A, so 3263
                                ' at 25 gives 815.75. Cap1 then stores the sum of the two Cap1
                                ' values: the day count of 20 plus the per-day fraction written by
                                ' p_20A.
                                mCONCEPTOS.Item("21").Cap1 = (mCONCEPTOS.Item("20").Cap1 + mCONCEPTOS.Item("20A").Cap1)
                            End If


                            Dim AcumuladoExento As Double

                            ' With an annual collection, the cap is reduced by the exempt premium
                            ' already accumulated this year. Without one, the full cap applies to
                            ' this amount alone.
                            If mCONCEPTOSANUALES IsNot Nothing Then


                                With mCONCEPTOSANUALES.Item("EX21")

                                    ' In the year's first period nothing has accumulated, so the
                                    ' full cap is available. Otherwise the remaining amount is the
                                    ' cap minus AcumuladoAnual, for example 1500 − 900 = 600.
                                    If mPERIODO.IsAnioInicio Then
                                        AcumuladoExento = LimiteExentoPV
                                    Else


                                        ' The equality test compares the two values as text, so
                                        ' zero remaining is set here only when both print
                                        ' identically. Every other case goes through the
                                        ' subtraction.
                                        If LimiteExentoPV.ToString = .AcumuladoAnual.ToString Then
                                            AcumuladoExento = 0
                                        Else
                                            AcumuladoExento = LimiteExentoPV - .AcumuladoAnual
                                        End If
                                    End If


                                    ' Clamps a negative remaining amount, produced when
                                    ' AcumuladoAnual exceeds the cap, to zero so the exempt part
                                    ' never goes below zero.
                                    If AcumuladoExento < 0 Then AcumuladoExento = 0

                                    ' With 600 remaining, a premium of 400 is fully exempt (EX21 =
                                    ' 400) and one of 800 splits into 600 exempt and 200 taxed.
                                    ' With 0 remaining, all of it is taxed. A premium exactly
                                    ' equal to the remaining amount takes the partial branch with
                                    ' the same result.
                                    If AcumuladoExento > mCONCEPTOS.Item("21").Total Then
                                        '......................................................totalmente exento
                                        mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total

                                        mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    ElseIf AcumuladoExento > 0 Then
                                        '.......................................................parcialmente exento
                                        mCONCEPTOS.Item("EX21").Total = AcumuladoExento

                                        mCONCEPTOS.Item("21").Exento = AcumuladoExento
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                    Else
                                        '......................................................totalmente gravado
                                        mCONCEPTOS.Item("EX21").Total = 0

                                        mCONCEPTOS.Item("21").Exento = 0
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                    End If
                                End With
                            Else
                                '............................. para el finiquito calculo con la formula siguiente
                                If LimiteExentoPV > mCONCEPTOS.Item("21").Total Then
                                    'TOTALMENTE EXENTO
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total

                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                Else
                                    'PARCIALMENTE EXENTO
                                    mCONCEPTOS.Item("EX21").Total = LimiteExentoPV

                                    mCONCEPTOS.Item("21").Exento = LimiteExentoPV
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                End If
                            End If

                            ' Adds the exempt part to the running EXEN total. As with PGR1, a
                            ' repeated call adds it again.
                            mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX21").Total


                        End With
                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Anniversary premium: pays the full yearly premium, f_vaca days at the daily wage times
    ''' f_pvaca percent. It pays only in the period whose date window contains the worker's hire
    ''' anniversary for the exercise year. The exempt part is then split against the yearly cap as
    ''' in the proportional helper. For company 003 with factor category S, it delegates entirely to
    ''' p_21_PRIMA_VACACIONAL_PROPORCIONAL_.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            'mCONCEPTOS -> conceptos del periodo a calcular
            'mCONCEPTOSANUALES -> conceptos acumulados en el simulador()


            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES

                            'EXCEPCION ESPECIFICA

                            If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor = "S" Then 'Categoria Factor sindical

                                Call Me.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                            Else

                                Dim iDiasVac As Integer = 0
                                Dim iPrimaVac As Integer = 0

                                Dim LimiteExentoPV As Double
                                LimiteExentoPV = IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                                Dim dFechaInicio As Date
                                ' A FechaIngreso equal to DateTime.MinValue is treated as unset,
                                ' and FechaAlta is used instead.
                                dFechaInicio = IIf(mTRABAJADOR.FechaIngreso = DateTime.MinValue, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)


                                ' A 29 February start cannot be rebuilt in a year whose period has
                                ' IsBisiesto False, so it is moved to 28 February before the
                                ' anniversary text is built. Day and month are compared as the
                                ' strings "29" and "2".
                                If mPERIODO.IsBisiesto = False And dFechaInicio.Day.ToString = "29" And dFechaInicio.Month.ToString = "2" Then
                                    dFechaInicio = dFechaInicio.AddDays(-1)
                                End If


                                Dim dFechaIniProv As String
                                ' The anniversary in the exercise year is kept as day/month/year
                                ' text. Later comparisons with Date values convert it with the
                                ' current culture, so that culture must read the day first. A hire
                                ' on 10 March gives "10/3/" followed by the exercise year.
                                dFechaIniProv = dFechaInicio.Day.ToString & "/" & dFechaInicio.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim

                                Dim dFechaIniEjer As Date
                                Dim dFechaFinEjer As Date

                                Dim IsPeriodoVariable As Boolean = False


                                '********************************************************************************************************
                                'VEMOS LAS DIFERENTES OPCIONES PARA CALCULAR LA PRIMA VACACIONAL, SEGUN EL PERIODO Y PARAMETROS DE NOMINA
                                '********************************************************************************************************

                                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                                    dFechaIniEjer = mPERIODO.FechaInicial
                                    dFechaFinEjer = mPERIODO.FechaFinal
                                    IsPeriodoVariable = True
                                End If

                                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                                    ' CDate parses the built day/month/year text with the current
                                    ' culture, so these window dates, like the anniversary text,
                                    ' rely on day-first formatting.
                                    dFechaIniEjer = CDate("1" & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
                                    dFechaFinEjer = CDate((mPERIODO.Dias_Mes) & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
                                    If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                                        IsPeriodoVariable = True
                                    End If
                                    If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                                        IsPeriodoVariable = True
                                    End If
                                End If


                                iDiasVac = mTRABAJADOR.f_vaca
                                ' Both locals are Integers, so fractional f_vaca or f_pvaca values
                                ' are rounded on assignment.
                                iPrimaVac = mTRABAJADOR.f_pvaca

                                ' Pays only when three tests hold: the window qualifies, the start
                                ' date is before the window start, and the anniversary falls
                                ' inside the window, boundaries included. For a hire on 10 March
                                ' in an earlier year and a PA period from 1 to 15 March, the
                                ' anniversary is inside, so 12 days at 500 and 25 percent give
                                ' 1500. In any other period, concept 21 keeps its prior value.
                                If IsPeriodoVariable And dFechaInicio < dFechaIniEjer And dFechaIniEjer <= dFechaIniProv And dFechaFinEjer >= dFechaIniProv Then


                                    '.................................................................dias pagados
                                    mCONCEPTOS.Item("21").Total = (iDiasVac * mTRABAJADOR.SueldoDiario) * (iPrimaVac / 100)
                                    mCONCEPTOS.Item("21").Cap1 = iDiasVac
                                    If mTRABAJADOR.ClaveCompania.Trim = "009" Then
                                        ' For company code 009, the yearly premium is turned into
                                        ' a daily amount in Cap3, and Total becomes that amount
                                        ' times DifDias09.
                                        mCONCEPTOS.Item("21").Cap3 = mCONCEPTOS.Item("21").Total / 365
                                        Dim DifDias09 As Integer
                                        DifDias09 = DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(dFechaInicio.Day.ToString & "/" & dFechaInicio.Month.ToString & "/" & System.DateTime.Now.Year)) And mPERIODO.FechaFinal >= CDate(dFechaInicio.Day.ToString & "/" & dFechaInicio.Month.ToString & "/" & System.DateTime.Now.Year)

                                        mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap3 * DifDias09
                                    End If


                                    '........................................................................................................................

                                    '........................................................................................verificar si excedio el limite exento

                                    Dim AcumuladoExento As Double

                                    ' Uses the same remaining-cap rule as the proportional helper.
                                    ' The full cap applies in the year's first period; otherwise
                                    ' it is the cap minus AcumuladoAnual, clamped at zero. The
                                    ' result then decides between fully exempt, partly exempt and
                                    ' fully taxed.
                                    If mCONCEPTOSANUALES IsNot Nothing Then
                                        With mCONCEPTOSANUALES.Item("EX21")


                                            If mPERIODO.IsAnioInicio Then
                                                AcumuladoExento = LimiteExentoPV
                                            Else

                                                If LimiteExentoPV.ToString.Trim = .AcumuladoAnual.ToString.Trim Then
                                                    AcumuladoExento = 0

                                                Else
                                                    AcumuladoExento = LimiteExentoPV - .AcumuladoAnual
                                                End If
                                            End If

                                            If AcumuladoExento < 0 Then AcumuladoExento = 0

                                            If AcumuladoExento > mCONCEPTOS.Item("21").Total Then
                                                '......................................................totalmente exento
                                                mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total

                                                mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                            ElseIf AcumuladoExento > 0 Then
                                                '.......................................................parcialmente exento
                                                mCONCEPTOS.Item("EX21").Total = AcumuladoExento

                                                mCONCEPTOS.Item("21").Exento = AcumuladoExento
                                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                            ElseIf AcumuladoExento = 0 Then

                                                '......................................................totalmente gravado
                                                mCONCEPTOS.Item("EX21").Total = 0

                                                mCONCEPTOS.Item("21").Exento = 0
                                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                            End If


                                        End With
                                    Else
                                        '.............. para el finiquito, calcula prima vacacional con la formula siguiente

                                        If LimiteExentoPV > mCONCEPTOS.Item("21").Total And mCONCEPTOS.Item("21").Total > 0 Then
                                            'TOTALMENTE EXENTO
                                            mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total

                                            mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                        Else
                                            'PARCIALMENTE EXENTO
                                            mCONCEPTOS.Item("EX21").Total = LimiteExentoPV

                                            mCONCEPTOS.Item("21").Exento = LimiteExentoPV
                                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                        End If
                                    End If
                                End If

                                ' Runs whether or not the anniversary branch paid anything, so
                                ' whatever EX21 holds at this point is added to EXEN.
                                mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX21").Total
                            End If

                        End With

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-percentage premium: only captured input sets the amount. Cap1 days are paid at the
    ''' daily wage with f_pvaca copied into Cap2 as the percentage; otherwise Cap3 is taken as a
    ''' fixed amount. When 21 is not captured, its Total is left as found and only the exempt split
    ''' runs.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            'mCONCEPTOS -> conceptos del periodo a calcular
            'mCONCEPTOSANUALES -> conceptos acumulados en el simulador()

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES

                            '.....................................................ver si rebasó el límite exento
                            Dim LimiteExentoPV As Double

                            LimiteExentoPV = IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)


                            If mCONCEPTOS.Item("21").Capturado Then
                                'CAPTURA
                                If mCONCEPTOS.Item("21").Cap1 <> 0 Then
                                    ' Overwrites any captured Cap2 with the worker's f_pvaca, so
                                    ' the percentage always comes from the worker. For example,
                                    ' Cap1 = 8 at 500 and 25 gives 1000.
                                    mCONCEPTOS.Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mCONCEPTOS.Item("21").Cap2 / 100)
                                Else
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap3
                                End If

                            End If


                            'DETERMINAR SI ES POR ENTERO O PARCIALMENTE
                            Dim AcumuladoExento As Double
                            If mCONCEPTOSANUALES IsNot Nothing Then


                                With mCONCEPTOSANUALES.Item("EX21")

                                    If mPERIODO.IsAnioInicio Then
                                        AcumuladoExento = LimiteExentoPV
                                    Else
                                        ' There is no text comparison here. The remaining amount
                                        ' is the cap minus AcumuladoAnual, and the clamp below
                                        ' handles overruns.
                                        AcumuladoExento = LimiteExentoPV - .AcumuladoAnual
                                    End If


                                    If AcumuladoExento < 0 Then AcumuladoExento = 0

                                    If AcumuladoExento > mCONCEPTOS.Item("21").Total Then
                                        '......................................................totalmente exento
                                        mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total

                                        mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    ElseIf AcumuladoExento > 0 Then
                                        '.......................................................parcialmente exento
                                        mCONCEPTOS.Item("EX21").Total = AcumuladoExento

                                        mCONCEPTOS.Item("21").Exento = AcumuladoExento
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                    Else
                                        '......................................................totalmente gravado
                                        mCONCEPTOS.Item("EX21").Total = 0

                                        mCONCEPTOS.Item("21").Exento = 0
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                    End If

                                End With
                            Else
                                '............................. para el finiquito calculo con la formula siguiente
                                If LimiteExentoPV > mCONCEPTOS.Item("21").Total Then
                                    'TOTALMENTE EXENTO
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total

                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                Else
                                    'PARCIALMENTE EXENTO
                                    mCONCEPTOS.Item("EX21").Total = LimiteExentoPV

                                    mCONCEPTOS.Item("21").Exento = LimiteExentoPV
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                End If
                            End If

                            mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX21").Total

                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 21A: a captured Cap1 becomes the amount, which is added to PGR1 and taxed in full.
    ''' When not captured, the existing Total is used as is.
    ''' </summary>
    Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Concept 22 takes the first nonzero of Cap1, Cap2 and Cap3 as its amount, whether or not the
    ''' concept is flagged as captured. With all three zero, Total keeps its prior value. The amount
    ''' joins PGR1 and is fully taxed.
    ''' </summary>
    Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Concept 23: a captured Cap1 becomes the total, which is added to PGR1 and fully taxed.
    ''' </summary>
    Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Concept 24 is a deduction: the captured Cap1 is negated, so 300 becomes −300 and Gravado is
    ''' −300 too. It is not added to PGR1.
    ''' </summary>
    Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("24").Capturado Then
                    .Item("24").Total = .Item("24").Cap1 * (-1)
                End If


                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 25 follows the same first-nonzero rule as concept 22.
    ''' </summary>
    Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Concept 27: a captured monthly amount in Cap1 is prorated by the net day count FVac. Company
    ''' 008 divides by 30, factor category C divides by 15, and all others divide by the days in the
    ''' month of the period start. For example, Cap1 = 3000 and FVac = 15 give 1500 for 008, and
    ''' 3000/31 × 15 ≈ 1451.61 in a 31-day month.
    ''' </summary>
    Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR

                        Dim FVac As Double
                        Dim DiasMes As Integer

                        DiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                        ' FVac adds the DVIG, DVAC, SEPD and DPEND day counts and then subtracts
                        ' DIASF, DIASP and DIASS. A negative result gives a negative amount.
                        FVac = (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total)
                        FVac = FVac - (mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASP").Total + mCONCEPTOS.Item("DIASS").Total)

                        If mCONCEPTOS.Item("27").Capturado Then
                            ' The company test comes first, so a 008 worker in category C still
                            ' divides by 30.
                            If mTRABAJADOR.ClaveCompania.Trim = "008" Then
                                mCONCEPTOS.Item("27").Total = ((mCONCEPTOS.Item("27").Cap1) / 30) * FVac
                            ElseIf mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                mCONCEPTOS.Item("27").Total = ((mCONCEPTOS.Item("27").Cap1 / 15) * FVac)
                            Else
                                mCONCEPTOS.Item("27").Total = ((mCONCEPTOS.Item("27").Cap1) / DiasMes) * FVac
                            End If

                        End If

                        ' When 27 is not captured, any existing Total is still added to PGR1 and
                        ' taxed in full.
                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("27").Total

                        mCONCEPTOS.Item("27").Exento = 0
                        mCONCEPTOS.Item("27").Gravado = mCONCEPTOS.Item("27").Total - mCONCEPTOS.Item("27").Exento


                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function

End Class
