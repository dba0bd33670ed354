' Computes payroll earnings concepts 20 through 27 for one worker and one period, writing Total,
' Exento and Gravado into named entries of the shared concept collection. Most routines add their
' Total to PGR1 and force Exento to zero, so the whole amount is taxable. The vacation premium
' (21) is instead split against an exempt cap of 15 daily UMA or minimum wages, reduced by the
' exempt already accumulated in the annual collection, and its exempt part is added to EXEN
' through EX21. p_21_PRIMA_VACACIONAL_ dispatches to the proportional, anniversary or captured
' variant, and 20 and 20A must run before the premium because it reads their totals and 20A marks
' 21 as captured. Each routine catches any exception and shows it in a message box, leaving the
' concepts as far as they were updated.
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_OPERACIONES

Partial Public Class CLS_CRYSTAL_MOS
    Implements I_FORMULARIO

#Region "Vacaciones"
    'FUNCION 20 ****************VACACIONES ********************
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Vacation pay. When 20 is captured, a nonzero Cap1 is read as days paid at the daily
        ' salary and copied into DVAC.Cap1; otherwise Cap2 is taken as a ready amount. Example:
        ' Cap1 = 6, SueldoDiario = 500 gives Total 3000. When not captured, the days come from
        ' DVAC.Total. If that is zero, Total keeps whatever it already held.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20").Capturado Then
                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    Else
                        If .Item("DVAC").Total > 0 Then
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                            .Item("20").Cap1 = .Item("DVAC").Total
                        End If
                    End If
                    ' The whole amount is accumulated in PGR1 and is fully taxable, because Exento
                    ' is fixed at zero.
                    .Item("PGR1").Total += .Item("20").Total
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    'FUNCION 20A ****************VACACIONES PROPORCIONALES EN LA NOMINA ********************
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Proportional vacation pay inside the payroll. The seniority row's annual vacation days
        ' are turned into a per-day rate by dividing by 365. That rate is multiplied by the paid
        ' days (DNOM + DPEND + the extra day) and the daily salary. Example: 12 days gives 12/365
        ' ≈ 0.0329, and with 15 paid days at 500 the Total is ≈ 246.58.
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS 'declara referencia
                        ' Days in the month of the period's start date, for example 31; it is used
                        ' only to decide the extra day below.
                        Dim Dias_Mes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        'si la 2da quincena tiene 31 dias y tipo de trabajador empieza con C y se paga a confianza, agrega 1 dia
                        Dim Dia_Extra As Integer = 0
                        If Dias_Mes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then Dia_Extra = 1
                        'obtiene los dias de vacaciones proporcionales
                        Dim anios As Integer
                        ' Completed anniversaries up to the period end select the seniority row.
                        ' The +1 makes the first year 1.
                        anios = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                        Dim RowTIPOSINTEGRACION() As DataRow
                        ' The filter is built by concatenating the trimmed worker type and the
                        ' year count as text. If no row matches, vac stays 0, so both 20A and
                        ' 21.Cap1 come out as 0.
                        RowTIPOSINTEGRACION = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & (CStr(anios)) & "'")
                        Dim vac As Double
                        Dim prima As Double
                        vac = 0.0
                        If RowTIPOSINTEGRACION.Length > 0 Then
                            ' The stored days are rounded to an integer by CInt before the
                            ' division by 365 makes the rate fractional.
                            vac = CInt(RowTIPOSINTEGRACION(0).Item("dias_vacaciones"))
                            prima = RowTIPOSINTEGRACION(0).Item("porcentaje_prima")
                            vac = vac / 365
                        End If
                        ' Marking 21 as captured, with the period's proportional vacation days in
                        ' Cap1, makes a later p_21_PRIMA_VACACIONAL_ call take its captured branch.
                        ' Its total then becomes those days times the daily salary times f_pvaca
                        ' percent, and the P, A and C routines are skipped.
                        .Item("21").Cap1 = vac * (.Item("DNOM").Total + .Item("DPEND").Total + Dia_Extra)
                        .Item("21").Capturado = True

                        ' 20A.Cap1 holds the per-day rate (days/365), not a day count.
                        .Item("20A").Cap1 = vac
                        .Item("20A").Total = vac * (.Item("DNOM").Total + .Item("DPEND").Total + Dia_Extra) * mTRABAJADOR.SueldoDiario
                        ' 20A is fully taxable and, unlike 20, is not added to PGR1 here.
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function

    'FUNCION 21
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Vacation premium entry point. When 21 is captured, the amount comes from Cap1 as days ×
        ' salary × f_pvaca percent, else from Cap2 as an amount, else it is 0, and it is split
        ' against the remaining exempt cap here. Otherwise the work is delegated to one of the
        ' variant routines.
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        With mCONCEPTOS 'declara referencia

                            ' Exempt cap: 15 daily UMA when the concept's Exento_UMA flag is set,
                            ' otherwise 15 daily minimum wages. Example: a daily UMA of 100 gives
                            ' a cap of 1500.
                            Dim PRIMA_EX As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            ' The captured branch compares against the cap left after the annual
                            ' accumulated exempt.
                            If .Item("21").Capturado Then
                                If .Item("21").Cap1 <> 0 Then
                                    ' Example: Cap1 = 12 days, salary 500, f_pvaca 25 gives 12 ×
                                    ' 500 × 0.25 = 1500.
                                    .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                                ElseIf .Item("21").Cap2 <> 0 Then 'acceder a la prima proporcional capturada en monto
                                    .Item("21").Total = .Item("21").Cap2
                                Else
                                    .Item("21").Total = 0
                                End If

                                Dim PRIMA_DISP As Double = PRIMA_EX
                                ' The cap left for this year is the cap minus the exempt already
                                ' accumulated in EX21. In the first period of the year, or without
                                ' annual data, the full cap is used. Example: cap 1500 and
                                ' accumulated 1000 leave 500, and a negative result is clamped to
                                ' 0.
                                If Not (mCONCEPTOSANUALES Is Nothing) AndAlso Not mPERIODO.IsAnioInicio Then PRIMA_DISP = PRIMA_EX - mCONCEPTOSANUALES.Item("EX21").AcumuladoAnual
                                If PRIMA_DISP < 0 Then PRIMA_DISP = 0
                                .Item("EX21").Total = 0
                                ' A zero premium leaves EX21 at 0 and leaves 21's Exento and
                                ' Gravado untouched. Unlike the variant routines, this branch does
                                ' not add EX21 into EXEN.
                                If .Item("21").Total <> 0 Then
                                    ' If the remaining cap exceeds the premium, all of it is
                                    ' exempt. Otherwise only the remaining cap is exempt and the
                                    ' rest is taxable. Example: premium 1500 with 500 left gives
                                    ' Exento 500 and Gravado 1000.
                                    If PRIMA_DISP > .Item("21").Total Then
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("PGR1").Total += (.Item("21").Total - PRIMA_EX)
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        .Item("EX21").Total = PRIMA_DISP
                                        .Item("21").Exento = PRIMA_DISP
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If
                                End If
                            Else

                                ' For company key "003", only category C workers get the
                                ' anniversary calculation; other "003" workers get no uncaptured
                                ' calculation in this method.
                                If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES) 'esta funcion se hizo para poder cumplir el algoritmo de la Quincena 24 del ejercicio 2013 que se tiene que incrementar 31 dias de vacaciones
                                End If

                                ' Other companies choose the variant by TipoPrimaVacacional ("P",
                                ' "A" or "C"); any other value computes nothing.
                                If mTRABAJADOR.ClaveCompania.Trim <> "003" Then
                                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then 'no hay prima proporcional hay que capturarla en el concepto 21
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

    'FUNCION 21
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Proportional premium: f_pvaca percent of the vacation pay in 20 plus 20A, unless 21 is
        ' captured. Example: 3000 + 246.58 at 25 percent gives ≈ 811.65.
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS 'declara referencia
                        Dim PRIMA_EX As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                        Dim RowGratificacion As CLS_CONCEPTO
                        Dim Exento_Gratificacion As Double

                        If .Item("21").Capturado Then
                            If .Item("21").Cap1 <> 0 Then
                                .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                            ElseIf .Item("21").Cap2 <> 0 Then 'acceder a la prima proporcional capturada en monto
                                .Item("21").Total = .Item("21").Cap2
                            ' Cap3 is a percentage applied to the combined vacation pay of 20 and
                            ' 20A.
                            ElseIf .Item("21").Cap3 <> 0 Then 'acceder a la prima proporcional capturada en porcentaje
                                .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                            Else
                                .Item("21").Total = 0
                            End If
                        Else
                            .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100) 'agregar a la prima proporcional el 20A
                            .Item("21").Cap1 = (.Item("20").Cap1 + .Item("20A").Cap1)

                        End If

                        'Funcion del Exento usando el acumulado anual del exento de prima vacacional
                        If Not (mCONCEPTOSANUALES Is Nothing) Then
                            RowGratificacion = mCONCEPTOSANUALES.Item("EX21")

                            If mPERIODO.IsAnioInicio = True Then
                                Exento_Gratificacion = PRIMA_EX
                            ElseIf (PRIMA_EX.ToString = RowGratificacion.AcumuladoAnual.ToString) Then
                                Exento_Gratificacion = 0
                            Else
                                Exento_Gratificacion = PRIMA_EX - RowGratificacion.AcumuladoAnual
                            End If
                            If Exento_Gratificacion < 0 Then Exento_Gratificacion = 0 'el exento no puede ser negativo por ende si es menor a 0 se le asigna 0

                            ' Three outcomes follow. If the remaining exempt exceeds the premium,
                            ' the whole premium is exempt. If some exempt remains, only that part
                            ' is exempt. If none remains, the whole premium is taxable. EX21
                            ' mirrors the exempt part in every case.
                            If Exento_Gratificacion > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            ElseIf Exento_Gratificacion > 0 Then
                                .Item("EX21").Total = Exento_Gratificacion
                                .Item("21").Exento = Exento_Gratificacion
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = 0
                                .Item("21").Exento = 0
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        Else
                            ' Without annual data, the full cap is compared with this period's
                            ' premium alone.
                            If PRIMA_EX > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("PGR1").Total += (.Item("21").Total - PRIMA_EX)
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = PRIMA_EX
                                .Item("21").Exento = PRIMA_EX
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If

                        ' The exempt part of the premium is accumulated into the period's total
                        ' exempt, EXEN.
                        .Item("EXEN").Total += .Item("EX21").Total
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function
    'FUNCION 21
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim RowGratificacion As CLS_CONCEPTO
        Dim Exento_Gratificacion As Double
        ' Anniversary premium. It pays the full annual premium, f_vaca days × salary × f_pvaca
        ' percent, only in a period whose window contains the worker's anniversary in the fiscal
        ' year. Category "S" workers of company "003" are routed to the proportional routine
        ' instead.
        Try
            'Prima Proporcional
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS 'declara referencia
                        Dim fecha_ingreso As Date
                        Dim fecha_aniversario As String
                        Dim fecha_inicial As Date
                        Dim fecha_final As Date
                        Dim fecha_fija As Boolean = False

                        ' CategoriaFactor is compared here without Trim, unlike in the dispatcher.
                        If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor = "S" Then
                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES) 'funcion con nombre equivocado, realmente se usaba como Gastos de Previsión Social
                        Else
                            Dim PRIMA_EX As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            ' The hire date falls back to FechaAlta when FechaIngreso holds the
                            ' default date value.
                            fecha_ingreso = IIf(mTRABAJADOR.FechaIngreso = #12:00:00 AM#, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)

                            'verifica si es bisiesto el año del ejecicio contra la fecha de pago de vacaciones si es bisiesto
                            If mPERIODO.IsBisiesto = False And fecha_ingreso.Day.ToString = "29" And fecha_ingreso.Month.ToString = "2" Then
                                ' A hire date of February 29 becomes February 28, so the
                                ' anniversary text built next still parses as a date in a non-leap
                                ' fiscal year.
                                fecha_ingreso = fecha_ingreso.AddDays(-1)
                            End If
                            ' The anniversary is built as day/month/fiscal-year text and later
                            ' parsed with CDate, so it relies on the current culture reading the
                            ' day first. Example: a hire on day 15 of month 3 gives "15/3/"
                            ' followed by Ejercicio.
                            fecha_aniversario = (fecha_ingreso.Day.ToString & "/" & fecha_ingreso.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim)

                            ' With "PA", the window is the period itself and is active in every
                            ' period.
                            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                                fecha_inicial = mPERIODO.FechaInicial
                                fecha_final = mPERIODO.FechaFinal
                                fecha_fija = True
                            End If
                            ' With "IM" or "FM", the window is the whole accumulation month. It is
                            ' active only in that month's first period (IM) or last period (FM),
                            ' so the premium is paid once per month at most.
                            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                                fecha_inicial = "1/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                                fecha_final = mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                                'Carga la prima proporcional en el mes de inicio
                                If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                                    fecha_fija = True
                                End If
                                'Carga la prima proporcional en el mes de fin
                                If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                                    fecha_fija = True
                                End If
                            End If

                            Dim diasVacaciones As Integer = 0
                            Dim diasPrimaVacacion As Integer = 0
                            diasVacaciones = mTRABAJADOR.f_vaca
                            diasPrimaVacacion = mTRABAJADOR.f_pvaca
                            'las descripciones dicen prima prop pero en algunos casos se utiliza como Gastos de Prevision
                            If fecha_fija And fecha_ingreso < fecha_inicial And fecha_inicial <= CDate(fecha_aniversario) And fecha_final >= CDate(fecha_aniversario) Then
                                Dim dias_laborados As Double
                                dias_laborados = Math.Truncate(CDec(DateDiff(DateInterval.Day, fecha_ingreso, mPERIODO.FechaInicial.AddMonths(-2)) / 365))

                                ' Example: f_vaca 12, salary 500, f_pvaca 25 gives 12 × 500 × 0.25
                                ' = 1500, with Cap1 recording the 12 days.
                                .Item("21").Total = diasVacaciones * mTRABAJADOR.SueldoDiario * (diasPrimaVacacion / 100)
                                .Item("21").Cap1 = diasVacaciones
                                'Para la compañía 009, el criterio que establecieron es que se obtiene, vacaciones que correpondería en el año, más aguimaldo y lo dividido entre 365 días y multiplicado por los días laborados.
                                If mTRABAJADOR.ClaveCompania.Trim = "009" Then
                                    ' Cap3 stores the annual premium spread over 365 days as a
                                    ' daily figure.
                                    .Item("21").Cap3 = .Item("21").Total / 365
                                    Dim DiasLaborados2013 As Integer = DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(fecha_aniversario)) _
                                                                        And (mPERIODO.FechaFinal >= (CDate(fecha_aniversario)))
                                    .Item("21").Total = (.Item("21").Cap3) * DiasLaborados2013
                                End If

                                ' The exempt split follows the same rules as in the proportional
                                ' routine: the remaining cap after the annual accumulated exempt,
                                ' clamped at zero.
                                If Not (mCONCEPTOSANUALES Is Nothing) Then
                                    RowGratificacion = mCONCEPTOSANUALES.Item("EX21")
                                    If mPERIODO.IsAnioInicio = True Then
                                        Exento_Gratificacion = PRIMA_EX
                                    ElseIf (PRIMA_EX.ToString.Trim = RowGratificacion.AcumuladoAnual.ToString.Trim) Then
                                        Exento_Gratificacion = 0
                                    Else
                                        Exento_Gratificacion = PRIMA_EX - RowGratificacion.AcumuladoAnual
                                    End If
                                    If Exento_Gratificacion < 0 Then Exento_Gratificacion = 0 'el exento no puede ser negativo por ende si es menor a 0 se le asigna 0

                                    'Una vez calculado el Exento compara si es mayor al monto total de la prima
                                    If Exento_Gratificacion > .Item("21").Total Then
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    ElseIf Exento_Gratificacion > 0 Then
                                        .Item("EX21").Total = Exento_Gratificacion
                                        .Item("21").Exento = Exento_Gratificacion
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    ElseIf Exento_Gratificacion = 0 Then
                                        .Item("EX21").Total = Exento_Gratificacion
                                        .Item("21").Exento = 0
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If
                                Else
                                    'Si no puede accesar a los acumulados anuales por alguna razón
                                    If .Item("21").Total > PRIMA_EX Then
                                        .Item("EX21").Total = PRIMA_EX
                                        .Item("PGR1").Total += (.Item("21").Total - PRIMA_EX)
                                        .Item("21").Exento = PRIMA_EX
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If
                                End If
                            End If

                            ' This line runs even when no premium was set this period, adding
                            ' whatever EX21 currently holds.
                            .Item("EXEN").Total += .Item("EX21").Total
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try


    End Function

    'FUNCION 21
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Captured premium. It only computes when 21 is captured: a nonzero Cap1 is days paid at
        ' salary × f_pvaca percent, and Cap2 is overwritten with that percentage; otherwise Cap3
        ' is the amount. When 21 is not captured, Total keeps its current value and is still split
        ' against the cap.
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS 'declara referencia
                        Dim PRIMA_EX As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                        If (.Item("21").Capturado) Then
                            If (.Item("21").Cap1 <> 0) Then
                                .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                            Else
                                .Item("21").Total = .Item("21").Cap3
                            End If
                        End If
                        Dim RowGratificacion As CLS_CONCEPTO
                        Dim Exento_Gratificacion As Double

                        'Funcion del Exento usando el acumulado anual del exento de prima vacacional
                        If Not (mCONCEPTOSANUALES Is Nothing) Then

                            RowGratificacion = mCONCEPTOSANUALES.Item("EX21")
                            If mPERIODO.IsAnioInicio = True Then
                                Exento_Gratificacion = PRIMA_EX
                            Else
                                ' There is no text-equality check here; an over-consumed cap
                                ' simply goes negative and is clamped to zero below.
                                Exento_Gratificacion = PRIMA_EX - RowGratificacion.AcumuladoAnual
                            End If
                            If Exento_Gratificacion < 0 Then Exento_Gratificacion = 0 'el exento no puede ser negativo por ende si es menor a 0 se le asigna 0


                            'Una vez calculado el Exento compara si es mayor al monto total de la prima

                            If Exento_Gratificacion > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            ElseIf Exento_Gratificacion > 0 Then
                                .Item("EX21").Total = Exento_Gratificacion
                                .Item("21").Exento = Exento_Gratificacion
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = 0
                                .Item("21").Exento = 0
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If

                        Else
                            'Si no puede accesar a los acumulados anuales por alguna razón
                            If PRIMA_EX > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("PGR1").Total += (.Item("21").Total - PRIMA_EX)
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = PRIMA_EX
                                .Item("21").Exento = PRIMA_EX
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If

                        .Item("EXEN").Total += .Item("EX21").Total
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try

    End Function
    'FUNCION 21A****************** PROPORCIONALES DE VACACIONES ANOS ANTERIORES ******************
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Prior-year proportional vacation. A captured Cap1 is taken as the amount, which is fully
        ' taxable and accumulated in PGR1.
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
#End Region

    'FUNCION 22 (PREMIO POR PRODUCTIVIDAD)
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Productivity bonus. The first nonzero value among Cap1, Cap2 and Cap3 becomes the
        ' amount, regardless of Capturado. Example: Cap1 = 0 and Cap2 = 800 give 800. If all three
        ' are zero, Total keeps its current value.
        Try

            With mCONCEPTOS 'declara referencia
                'verifica si tiene valor en alguna de las capturas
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

    'FUNCION 23 (GRATIFICACION_10_MAYO)
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' A captured Cap1 is the amount. It is fully taxable and accumulated in PGR1.
        Try

            With mCONCEPTOS 'declara referencia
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

    'FUNCION 24 (Descuento por Pago en Exceso)
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The captured Cap1 is stored negated, so Cap1 = 200 gives Total -200. It is not added to
        ' PGR1.
        Try
            With mCONCEPTOS 'declara referencia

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

    'FUNCION 25 (Incentivo)
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The first nonzero value among Cap1, Cap2 and Cap3 becomes the amount, as in concept 22.
        Try
            With mCONCEPTOS 'declara referencia
                'verifica si tiene valor en alguna de las capturas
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

    'FUNCION 27 (Ayuda renta)
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Rent aid. A captured Cap1 is prorated by the days worked in the period.
        Try
            With mPERIODO
                With mCONCEPTOS 'declara referencia
                    Dim Dias_Mes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    Dim DiasLaborados As Double
                    ' Days worked: DVIG + DVAC + SEPD + DPEND, minus DIASF + DIASP + DIASS.
                    DiasLaborados = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                    DiasLaborados -= (.Item("DIASF").Total + .Item("DIASP").Total + .Item("DIASS").Total)

                    If .Item("27").Capturado Then
                        ' The divisor is 30 for company "008", 15 for category C, and the days of
                        ' the start month otherwise. Example: Cap1 3000, a 31-day month and 15
                        ' days worked give 3000 / 31 × 15 ≈ 1451.61.
                        If mTRABAJADOR.ClaveCompania.Trim = "008" Then
                            .Item("27").Total = (.Item("27").Cap1 / 30) * DiasLaborados
                        ElseIf mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("27").Total = (.Item("27").Cap1 / 15) * DiasLaborados
                        Else
                            .Item("27").Total = (.Item("27").Cap1 / Dias_Mes) * DiasLaborados
                        End If
                    End If
                    .Item("PGR1").Total += .Item("27").Total
                    .Item("27").Exento = 0
                    .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function


End Class
