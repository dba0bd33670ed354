' Computes vacation pay, proportional vacation pay, the vacation premium and several other
' earnings (productivity prize, gratification, overpayment discount, incentive, rent help) for one
' worker in one payroll period. Each method reads and writes entries of a concept collection keyed
' by code, setting Total, Exento and Gravado, and adds amounts to the shared accumulators PGR1 and
' EXEN. Order matters: 20 and 20A must be computed before 21 because the premium is derived from
' their totals, and 20A marks 21 as captured. The premium entry point picks a proportional,
' anniversary or captured method from the company key and gPARAMS02.TipoPrimaVacacional, each
' capping the exempt part at 15 daily UMA or minimum wages, reduced by the yearly EX21
' accumulation when an annual collection is given.
Imports Espirit.Partidas
Imports LORVAVEX.ESPIRIT.CALCULO.MODELOS
Imports LORVAVEX.ESPIRIT.CONSULTA
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports LORVAVEX.ESPIRIT.CALCULO.MODULOS
Imports System.Data.OleDb
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_SFO_504
    Implements I_FORMULARIO

    ''' <summary>
    ''' Vacation pay (concept 20) from captured days, a captured amount, or the vacation days
    ''' already counted in DVAC; the result is fully taxable and is added to PGR1.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    ' Captured with days in Cap1: pays days times daily salary and copies the days
                    ' into DVAC.Cap1, e.g. 3 days at 500 gives Total 1500. Captured with Cap1 zero
                    ' treats Cap2 as a fixed amount.
                    If .Item("20").Capturado = True Then
                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    Else
                        'Aplica un pago por la cantidad de dias vacaciones incapacidades 
                        If .Item("DVAC").Total > 0 Then
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                            .Item("20").Cap1 = .Item("DVAC").Total
                        End If
                    End If

                    .Item("PGR1").Total += .Item("20").Total

                    ' Vacation pay has no exempt part, so Gravado always equals Total.
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With
        Catch ex As Exception
            ' Errors are only shown in a message box and swallowed, so the concepts may be left
            ' partly updated; every method in this file handles failures the same way.
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Proportional vacation pay (20A): spreads the yearly vacation days from the integration table
    ''' over the days paid in this period, and prepares concept 21 so the premium is later computed
    ''' from the same factor.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS


                Dim diasMes As Integer
                Dim anio_trab As Integer
                diasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim DifMes As Integer = 0
                ' One extra day (DifMes) is paid only when the starting month has 31 days, the
                ' period category starts with Q, this is the month-end period, the worker type
                ' starts with C and gPARAMS02.PagoConfianza is set.
                If diasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                    DifMes = 1
                End If

                ' REalizar el calculo de acuerdo al valor de vacaciones en la tabla de integracion de salario'
                anio_trab = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim Rows_dias() As DataRow

                ' Filters the integration table by worker type and seniority; quotes in the type
                ' are doubled so the Select expression stays valid.
                Rows_dias = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & anio_trab & "'")
                Dim Vigenciaanio_vacaciones As Double = 0


                Dim dias_vacaciones As Integer = 0
                Dim porcentaje_prima As Double = 0
                ' With no matching row the factor stays 0, so 20A and the 21 capture both end up
                ' as 0.
                If Rows_dias.Length > 0 Then
                    dias_vacaciones = CType(Rows_dias(0)("dias_vacaciones"), Integer)
                    porcentaje_prima = CType(Rows_dias(0)("porcentaje_prima"), Double)
                    ' Daily accrual factor: 12 vacation days gives 12 / 365 ≈ 0.032877 days of
                    ' vacation per day worked.
                    Vigenciaanio_vacaciones = dias_vacaciones / 365
                End If


                ' Marking 21 as captured with Cap1 set to the factor makes the premium methods
                ' take their captured branch, multiplying Cap1 by daily salary and f_pvaca
                ' percent; this only takes effect if 20A runs before 21.
                .Item("21").Cap1 = Vigenciaanio_vacaciones
                .Item("21").Capturado = True

                .Item("20A").Cap1 = Vigenciaanio_vacaciones
                ' Factor times paid days (DNOM + DPEND + DifMes) times daily salary, e.g. 0.032877
                ' × (15 + 0 + 1) × 500 ≈ 263.01. Unlike concept 20, this amount is not added to
                ' PGR1 here.
                .Item("20A").Total = Vigenciaanio_vacaciones * (.Item("DNOM").Total + .Item("DPEND").Total + DifMes) * mTRABAJADOR.SueldoDiario
                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Vacation premium (concept 21) entry point: computes a captured premium directly, otherwise
    ''' delegates to the proportional, anniversary or captured method.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'Tope de exención de prima vacacional
                Dim TopeEX As Double = IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                ' Captured: Cap1 is days paid at the worker's premium percent, e.g. 6 days × 500 ×
                ' 25 / 100 = 750; otherwise Cap2 is a fixed amount, and with neither Total is 0.
                ' This branch caps the exemption by TopeEX alone, without looking at the yearly
                ' accumulation, and does not add to EXEN.
                If .Item("21").Capturado = True Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    Else
                        .Item("21").Total = 0
                    End If
                    .Item("EX21").Total = 0
                    If .Item("21").Total > 0 AndAlso .Item("21").Total <> 0 Then
                        If TopeEX > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("PGR1").Total += .Item("21").Total - TopeEX
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = TopeEX
                            .Item("21").Exento = TopeEX
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If

                    End If
                Else

                    ' Company key 003 with factor category C always uses the anniversary method;
                    ' company 003 with any other category gets no premium from this method.
                    If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, _
                                                           mPERIODO, _
                                                           mCONCEPTOS, _
                                                           mCONCEPTOSANUALES)
                    End If


                    ' Other companies choose by gPARAMS02.TipoPrimaVacacional: P proportional, A
                    ' anniversary, C captured; any other value leaves 21 untouched.
                    If mTRABAJADOR.ClaveCompania.Trim <> "003" Then
                        If gPARAMS02.TipoPrimaVacacional = "P" Then

                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, _
                                                                mPERIODO, _
                                                                mCONCEPTOS, _
                                                                mCONCEPTOSANUALES)

                        ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then


                            p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, _
                                                               mPERIODO, _
                                                               mCONCEPTOS, _
                                                               mCONCEPTOSANUALES)
                        ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then

                            p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, _
                                                             mPERIODO, _
                                                             mCONCEPTOS, _
                                                             mCONCEPTOSANUALES)
                        End If
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional premium: a percent of vacation pay (20 plus 20A), with the exempt part limited
    ''' by what remains of the yearly cap, and the exempt amount added to EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        'Prima Vacacional Proporcional
        Try

            With mCONCEPTOS
                Dim TopeEX As Double = IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                ' Captured options in priority order: Cap1 days at the worker percent, Cap2 fixed
                ' amount, Cap3 percent applied to 20 + 20A totals; all zero gives 0.
                If .Item("21").Capturado = True Then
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
                    ' Not captured: f_pvaca percent of vacation pay, e.g. (1500 + 263.01) × 25 /
                    ' 100 ≈ 440.75; Cap1 records the days from 20 plus the accrual factor from
                    ' 20A.
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                    .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1

                End If

                Dim _Tope21 As Double
                ' With an annual collection, the exemption left for this period is the cap minus
                ' the EX21 amount already accumulated this year; in the year's first period the
                ' full cap applies.
                If Not mCONCEPTOSANUALES Is Nothing Then
                    Dim mCC As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                    If mPERIODO.IsAnioInicio Then
                        _Tope21 = TopeEX
                    ElseIf TopeEX.ToString = mCC.AcumuladoAnual.ToString Then
                        _Tope21 = 0
                    Else
                        ' E.g. cap 1500 with 900 accumulated leaves 600; a premium of 1000 then
                        ' gets Exento 600 and Gravado 400.
                        _Tope21 = TopeEX - mCC.AcumuladoAnual
                    End If

                    ' Accumulation above the cap would give a negative remainder, which is clamped
                    ' to 0 so the whole premium becomes taxable.
                    If _Tope21 < 0 Then _Tope21 = 0

                    If _Tope21 > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    ElseIf _Tope21 > 0 Then
                        .Item("EX21").Total = _Tope21
                        .Item("21").Exento = _Tope21
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = 0
                        .Item("21").Exento = 0
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If

                Else
                    ' Without an annual collection only the per-period cap applies, and when the
                    ' premium exceeds it the cap is the exempt part.
                    If TopeEX > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("PGR1").Total += .Item("21").Total - TopeEX
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = TopeEX
                        .Item("21").Exento = TopeEX
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If
                ' The exempt premium from whichever branch ran is added to the running exempt
                ' total.
                .Item("EXEN").Total += .Item("EX21").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Anniversary premium: pays the worker's full yearly premium in the period (or month)
    ''' containing the hire-date anniversary, with the same yearly exemption limit as the
    ''' proportional method.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                       ByVal mPERIODO As CLS_PERIODO, _
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                       ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Company 003 with category exactly S (untrimmed) is handed to the proportional
                ' method and exits early, so the EXEN addition at the end of this method is
                ' skipped; the proportional method adds it itself.
                If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor = "S" Then

                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, _
                                                        mPERIODO, _
                                                        mCONCEPTOS, _
                                                        mCONCEPTOSANUALES)

                    Exit Function
                End If

                Dim _f_vaca_TRAB As Integer
                Dim _f_pvaca_TRAB As Integer
                Dim _TOPE_EXEN_UMA As Double
                _TOPE_EXEN_UMA = IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                Dim _FECHA_ALTA As Date
                ' A hire date equal to the default Date value counts as not set, and the
                ' registration date is used instead.
                _FECHA_ALTA = IIf(mTRABAJADOR.FechaIngreso = #12:00:00 AM#, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)

                ' A February 29 hire date becomes February 28 when the period year is not a leap
                ' year, so the anniversary string below is a valid date.
                If Not mPERIODO.IsBisiesto And _FECHA_ALTA.Day.ToString = "29" And _FECHA_ALTA.Month.ToString = "2" Then
                    _FECHA_ALTA = _FECHA_ALTA.AddDays(-1)
                End If

                ' Anniversary in the payroll year as a day/month/year string; CDate reads it by
                ' the current culture's date order, so the day-first order is assumed.
                Dim FECHA_PAGO_VACACIONAL As String = _FECHA_ALTA.Day.ToString & "/" & _FECHA_ALTA.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim()

                Dim FECHA_INICIAL_LIMITE As Date
                Dim FECHA_FINAL_LIMITE As Date

                Dim PAGO_VACACIONAL_ANIVERSARIO As Boolean = False

                ' Frequency PA limits the window to the payroll period itself and always allows
                ' payment.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then  ' PA = ANUAL'
                    FECHA_INICIAL_LIMITE = mPERIODO.FechaInicial
                    FECHA_FINAL_LIMITE = mPERIODO.FechaFinal
                    PAGO_VACACIONAL_ANIVERSARIO = True
                End If

                ' Frequencies IM and FM widen the window to the whole accumulation month, but pay
                ' only in the month's first period (IM) or last period (FM). With any other
                ' frequency nothing is paid, but whatever EX21 holds is still added to EXEN at the
                ' end.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    FECHA_INICIAL_LIMITE = "1/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                    FECHA_FINAL_LIMITE = mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                    If mPERIODO.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                        PAGO_VACACIONAL_ANIVERSARIO = True
                    End If

                    If mPERIODO.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        PAGO_VACACIONAL_ANIVERSARIO = True
                    End If
                End If


                _f_vaca_TRAB = mTRABAJADOR.f_vaca
                ' Storing into an Integer rounds any fractional premium percent before it is used.
                _f_pvaca_TRAB = mTRABAJADOR.f_pvaca

                ' Pays only when payment is allowed, the worker was hired before the window
                ' starts, and the anniversary falls inside the window; e.g. hire on 10 March and a
                ' window of 1 to 15 March pays in that period.
                If PAGO_VACACIONAL_ANIVERSARIO = True And _FECHA_ALTA < FECHA_INICIAL_LIMITE And FECHA_INICIAL_LIMITE <= CDate(FECHA_PAGO_VACACIONAL) And FECHA_FINAL_LIMITE >= CDate(FECHA_PAGO_VACACIONAL) Then

                    Dim VAL_ANTIGUEDAD As Double

                    VAL_ANTIGUEDAD = CType(Decimal.Truncate(DateDiff(DateInterval.Day, _FECHA_ALTA, mPERIODO.FechaInicial.AddMonths(-2)) / 365), Double)


                    ' Full yearly premium: vacation days × daily salary × percent, e.g. 12 × 500 ×
                    ' 25 / 100 = 1500; Cap1 records the days.
                    .Item("21").Total = _f_vaca_TRAB * mTRABAJADOR.SueldoDiario * (_f_pvaca_TRAB / 100)
                    .Item("21").Cap1 = _f_vaca_TRAB

                    ' For company key 009 the total is recomputed as a per-day share (Total / 365
                    ' kept in Cap3) multiplied by the day count x.
                    If mTRABAJADOR.ClaveCompania.Trim = "009" Then
                        .Item("21").Cap3 = .Item("21").Total / 365
                        Dim x As Integer
                        x = DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(_FECHA_ALTA.Day.ToString & "/" & _FECHA_ALTA.Month.ToString & "/" & mPERIODO.Ejercicio)) And (mPERIODO.FechaFinal >= CDate(_FECHA_ALTA.Day.ToString & "/" & _FECHA_ALTA.Month.ToString & "/" & mPERIODO.Ejercicio))
                        .Item("21").Total = .Item("21").Cap3 * x
                    End If

                    Dim _Tope21 As Double

                    ' Same yearly remaining-cap logic as the proportional method, using the
                    ' string-form equality check to detect a used-up cap.
                    If Not mCONCEPTOSANUALES Is Nothing Then
                        Dim mCC As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                        If mPERIODO.IsAnioInicio Then
                            _Tope21 = _TOPE_EXEN_UMA
                        ElseIf _TOPE_EXEN_UMA.ToString.Trim = mCC.AcumuladoAnual.ToString.Trim Then
                            _Tope21 = 0
                        Else
                            _Tope21 = _TOPE_EXEN_UMA - mCC.AcumuladoAnual
                        End If

                        If _Tope21 < 0 Then _Tope21 = 0

                        If _Tope21 > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf _Tope21 > 0 Then
                            .Item("EX21").Total = _Tope21
                            .Item("21").Exento = _Tope21
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf _Tope21 = 0 Then
                            .Item("EX21").Total = 0
                            .Item("21").Exento = 0
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If

                    Else
                        ' Without an annual collection, any amount above the cap is exempt up to
                        ' the cap and the excess is added to PGR1.
                        If .Item("21").Total > _TOPE_EXEN_UMA Then
                            .Item("EX21").Total = _TOPE_EXEN_UMA
                            .Item("PGR1").Total += .Item("21").Total - _TOPE_EXEN_UMA
                            .Item("21").Exento = _TOPE_EXEN_UMA
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                End If
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured premium: takes the premium from captured days or a captured amount, then applies
    ''' the same exemption limit as the other methods.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                     ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        'Prima Vacacional Capturada
        Try

            With mCONCEPTOS
                'Tope de exención de prima vacacional
                Dim TopeEX As Double = IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                If .Item("21").Capturado = True Then

                    ' With captured days, Cap2 is overwritten with the worker's premium percent,
                    ' so a value captured in Cap2 is never used; with Cap1 zero, Cap3 is the fixed
                    ' amount. If not captured at all, Total keeps its prior value.
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                    Else
                        .Item("21").Total = .Item("21").Cap3
                    End If

                End If
                If Not mCONCEPTOSANUALES Is Nothing Then
                    Dim _Tope21 As Double
                    Dim mCC As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                    If mPERIODO.IsAnioInicio Then
                        _Tope21 = TopeEX
                    Else
                        ' No string-equality shortcut here; a used-up or exceeded cap still ends
                        ' at 0 through the clamp below.
                        _Tope21 = TopeEX - mCC.AcumuladoAnual
                    End If

                    If _Tope21 < 0 Then _Tope21 = 0

                    If _Tope21 > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    ElseIf _Tope21 > 0 Then
                        .Item("EX21").Total = _Tope21
                        .Item("21").Exento = _Tope21
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = 0
                        .Item("21").Exento = 0
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If

                Else

                    ' Without an annual collection only the per-period cap limits the exempt part.
                    If TopeEX > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("PGR1").Total += .Item("21").Total - TopeEX
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = TopeEX
                        .Item("21").Exento = TopeEX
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
    ''' Premium for a previous year (21A): a captured Cap1 is the amount; it is fully taxable and
    ''' added to PGR1.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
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
    ''' <summary>
    ''' Productivity prize: takes the first non-zero of Cap1, Cap2, Cap3 regardless of the captured
    ''' flag; if all are zero Total keeps its prior value, which is still added to PGR1.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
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
    ''' Gratification (23): captured Cap1 is the amount, fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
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
    ''' Overpayment discount: the captured amount is stored negative, and unlike the other concepts
    ''' here it is not added to PGR1.
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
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
    ''' Incentive: same first-non-zero rule over Cap1, Cap2, Cap3 as the productivity prize, fully
    ''' taxable and added to PGR1.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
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
    ''' Rent help: prorates a captured monthly amount by the days worked in the period.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim diasMes As Integer
                Dim Dias_Trabajados As Double

                diasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                ' Days worked are valid, vacation, SEPD and pending days minus the DIASF, DIASP
                ' and DIASS days, e.g. 15 + 0 + 0 + 0 − 1 = 14.
                Dias_Trabajados = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                Dias_Trabajados -= (.Item("DIASF").Total + .Item("DIASP").Total + .Item("DIASS").Total)

                ' The divisor depends on the worker: 30 for company key 008, 15 for factor
                ' category C, otherwise the days in the period's starting month. With 3000 and 14
                ' days: 1400, 2800, or about 1354.84 in a 31-day month.
                If .Item("27").Capturado = True Then
                    If mTRABAJADOR.ClaveCompania.Trim = "008" Then
                        .Item("27").Total = .Item("27").Cap1 / 30 * Dias_Trabajados
                    ElseIf mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        .Item("27").Total = .Item("27").Cap1 / 15 * Dias_Trabajados
                    Else
                        .Item("27").Total = .Item("27").Cap1 / diasMes * Dias_Trabajados
                    End If

                End If

                ' If not captured, Total keeps its prior value and that amount is still added to
                ' PGR1 as fully taxable.
                .Item("PGR1").Total += .Item("27").Total

                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function


End Class
