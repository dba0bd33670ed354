' Computes payroll perception concepts for one worker and period, reading and writing amounts in a
' concept collection keyed by code. Each method takes either a captured value (Cap1, Cap2 or Cap3)
' or a value derived from the daily salary, day-count concepts and a lookup table. It stores that
' value in Total, splits it into Exento and Gravado, and adds amounts into shared accumulators
' such as PGR1 and EXEN. The vacation prima methods depend on earlier results: the proportional
' variant reads the totals of concepts 20 and 20A, and p_20A_VacacionesProporcionNom marks concept
' 21 as captured, so the calling order changes the outcome. Prima variants cap the exempt part at
' fifteen days of the daily UMA or minimum wage, optionally net of what the year has already
' exempted.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS


Partial Public Class CLS_RENBERO : Implements I_FORMULARIO

    ''' <summary>
    ''' Vacation pay for concept 20. A captured day count in Cap1 is priced at the daily salary and
    ''' copied to DVAC.Cap1; with Cap1 zero, Cap2 is taken as an amount. Uncaptured, the DVAC day
    ''' total is priced instead, e.g. DVAC 5 days at 400 gives Total 2000 and Cap1 5. With neither,
    ''' Total keeps whatever value it already had.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
                    ' The total, including one left unchanged above, is added to PGR1 on every
                    ' call, so calling this twice in the same run adds it twice.
                    .Item("PGR1").Total += .Item("20").Total
                    .Item("20").Exento = 0 'Nomas si' es Otro
                    ' With Exento zero, the whole total is taxable.
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With
        Catch ex As Exception
            ' Errors are shown and swallowed, so the caller continues with whatever concept values
            ' were already set before the failure.
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional vacation for concept 20A: the yearly vacation days for the worker's type and
    ''' seniority become a per-day fraction applied to the days paid in the period. It also writes
    ''' that fraction into concept 21 and flags it captured, so a later p_21_PRIMA_VACACIONAL_ call
    ''' prices the prima from Cap1 instead of its non-captured paths.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    Dim wDiasMes As Integer, wAniob As Integer = 0
                    ' Days in the month of the period's start date, used only for the 31-day test
                    ' below.
                    wDiasMes = Date.DaysInMonth(CInt(Year(.FechaInicial)), CInt(Month(.FechaInicial)))
                    '------------------------------------------------------------------------------------
                    'Para Obtener el Porcentaje de Vacaciones Correspondiente
                    If (wDiasMes = 31) And _
                       (Mid(.Categoria, 1, 1) = "Q") And _
                       (.IsMesFin) And _
                       (Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C") And _
                       (gPARAMS02.PagoConfianza = True) Then
                        ' One extra paid day is added only when all five hold: the start month has
                        ' 31 days, the period category starts with Q, the period is a month end,
                        ' the worker type starts with C and PagoConfianza is on.
                        wAniob = 1
                    End If
                    '------------------------------------------------------------------------------------
                    Dim wAntiguedad As Integer
                    ' Completed years of service plus 1: someone hired in December and paid in
                    ' the next January gets 0 + 1 = 1.
                    wAntiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    Dim _rowsTS() As DataRow
                    ' Looks up the integration table by worker type and seniority, with seniority
                    ' compared as quoted text. Only the first matching row is used; with no match
                    ' wVac stays 0, which makes both the 20A total and the fraction written to 21
                    ' zero.
                    _rowsTS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & wAntiguedad & "'")
                    Dim wVac As Double = 0
                    If _rowsTS.Length > 0 Then
                        Dim wDias_Vacaciones As Integer
                        Dim wPorcentaje_Prima As Double
                        wDias_Vacaciones = _rowsTS(0)("dias_vacaciones")
                        wPorcentaje_Prima = _rowsTS(0)("porcentaje_prima")
                        ' Vacation days earned per calendar day, e.g. 12 days gives 12 / 365 ≈
                        ' 0.0329.
                        wVac = wDias_Vacaciones / 365
                    End If
                    With mCONCEPTOS
                        ' Concept 21 receives the fraction, not a day count, and Capturado is
                        ' forced so the prima takes its captured path.
                        .Item("21").Cap1 = wVac
                        .Item("21").Capturado = True
                        '------------------------------------------------------------------------------------
                        .Item("20A").Cap1 = wVac
                        ' Total is fraction × (DNOM + DPEND + extra day) × daily salary; e.g.
                        ' 12/365 × (15 + 0 + 1) × 400 ≈ 210.41.
                        .Item("20A").Total = wVac * (.Item("DNOM").Total + .Item("DPEND").Total + wAniob) * mTRABAJADOR.SueldoDiario
                        .Item("20A").Exento = 0
                        ' No exempt part, so the whole amount is taxable; unlike concept 20 it is
                        ' not added to PGR1.
                        .Item("20A").Gravado = .Item("20A").Total
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Vacation prima for concept 21. Captured, it is priced here: Cap1 days × daily salary ×
    ''' f_pvaca percent, else Cap2 as an amount, else zero, with the exempt part capped at wExeUMA.
    ''' Not captured, the work goes to the proportional, anniversary or captured variant, chosen by
    ''' company key, CategoriaFactor and TipoPrimaVacacional.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' Exempt ceiling is 15 days of UMA_Diario when the concept is flagged
                        ' Exento_UMA, otherwise 15 days of SalarioMinimoDf; e.g. a daily UMA of
                        ' 100 gives 1500.
                        Dim wExeUMA As Double = IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                        If .Item("21").Capturado Then
                            If .Item("21").Cap1 <> 0 Then
                                ' E.g. Cap1 6 days, salary 400 and f_pvaca 25 give 6 × 400 × 0.25
                                ' = 600.
                                .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                            ElseIf .Item("21").Cap2 <> 0 Then
                                .Item("21").Total = .Item("21").Cap2
                            Else
                                .Item("21").Total = 0
                            End If
                            .Item("EX21").Total = 0
                            ' A total below the ceiling is fully exempt (600 against 1500 leaves
                            ' Gravado 0); otherwise the ceiling is exempt and the rest taxable,
                            ' e.g. 2000 gives Exento 1500 and Gravado 500. This branch does not
                            ' add EX21 into EXEN, unlike the variants.
                            If .Item("21").Total <> 0 Then
                                If wExeUMA > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("PGR1").Total += .Item("21").Total - wExeUMA
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = wExeUMA
                                    .Item("21").Exento = wExeUMA
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If
                        Else
                            ' For company key 003 only CategoriaFactor C is handled, by the
                            ' anniversary variant; other categories of that company get no prima
                            ' computed here.
                            If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            End If
                            If mTRABAJADOR.ClaveCompania.Trim <> "003" Then
                                ' Other companies pick the variant from TipoPrimaVacacional: P
                                ' proportional, A anniversary, C captured; any other value
                                ' computes nothing.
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
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional prima: a percentage of the vacation pay already computed for concepts 20 and
    ''' 20A, so those must run first in the same period. Captured values override it in the order
    ''' Cap1 (days), Cap2 (amount), Cap3 (percent of 20 plus 20A).
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim wExeUMA As Double = IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                        If .Item("21").Capturado Then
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
                            ' E.g. 20 at 2000 plus 20A at 210.41 with f_pvaca 25 gives 552.60;
                            ' Cap1 becomes the summed Cap1 values, where the 20A part is the
                            ' per-day fraction.
                            .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                            .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                        End If

                        ' With a year collection the ceiling is shared across the year: what
                        ' remains is wExeUMA minus the EX21 accumulated so far, or the full
                        ' ceiling in the year's first period.
                        Dim wExentoAnual As Double

                        If Not mCONCEPTOSANUALES Is Nothing Then
                            With mCONCEPTOSANUALES
                                'BUSCA EL ACUMULADO DE EXENTO DE TODO EL AÑO
                                With .Item("EX21")
                                    If mPERIODO.IsAnioInicio Then
                                        wExentoAnual = wExeUMA
                                    ElseIf wExeUMA.ToString = .AcumuladoAnual.ToString Then
                                        wExentoAnual = 0
                                    Else
                                        wExentoAnual = wExeUMA - .AcumuladoAnual

                                    End If
                                End With
                            End With

                            ' A negative remainder, when the accumulation exceeds the ceiling, is
                            ' clamped so nothing more is exempt.
                            If wExentoAnual < 0 Then wExentoAnual = 0

                            ' E.g. ceiling 1500 with 1200 already accumulated leaves 300; a 552.60
                            ' prima then gets Exento 300 and Gravado 252.60, while a 250 prima
                            ' would be fully exempt.
                            If wExentoAnual > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                If wExentoAnual > 0 Then
                                    .Item("EX21").Total = wExentoAnual
                                    .Item("21").Exento = wExentoAnual
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = 0
                                    .Item("21").Exento = 0
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento


                                End If

                            End If

                            'se utiliza la variable wexentoanual para saber si es primera quincena de todo el año o una mayor
                        ElseIf wExeUMA > .Item("21").Total And .Item("21").Total > 0 Then
                            ' Without a year collection the ceiling applies to this period alone,
                            ' and a positive total under it is fully exempt.
                            .Item("EX21").Total = .Item("21").Total
                            .Item("PGR1").Total += .Item("21").Total - wExeUMA
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            ' A total at or above the ceiling exempts the ceiling; a zero or
                            ' negative total exempts nothing.
                            .Item("EX21").Total = IIf(.Item("21").Total > 0, wExeUMA, 0)
                            .Item("21").Exento = .Item("EX21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                        ' The exempt amount is added to EXEN on each call.
                        .Item("EXEN").Total += .Item("EX21").Total
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Anniversary prima: the full yearly prima is paid in the period that contains the worker's
    ''' hire anniversary. Company 003 with CategoriaFactor S is sent to the proportional variant
    ''' instead.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If mTRABAJADOR.ClaveCompania.Trim = "003" And (mTRABAJADOR.CategoriaFactor.Trim = "S") Then
                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        Else
                            Dim wFechaInicio As DateTime, wFechaIniPeriodo As DateTime, wFechaFin As DateTime, wFIngreAniv As Integer
                            Dim wExeUMA As Double = IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            ' A FechaIngreso left at the default date falls back to FechaAlta.
                            wFechaInicio = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)

                            ' A 29 February start is moved to 28 February in non-leap periods, so
                            ' the anniversary text built below names a real date.
                            If mPERIODO.IsBisiesto = False And wFechaInicio.Day.ToString = "29" And wFechaInicio.Month.ToString = "2" Then
                                wFechaInicio = wFechaInicio.AddDays(-1)
                            End If

                            ' Anniversary in the period's fiscal year, built as day/month/year
                            ' text and converted implicitly when compared with the window dates
                            ' below.
                            Dim wFechaIngreAniv = wFechaInicio.Day.ToString & "/" & wFechaInicio.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim
                            Dim wEsAniv As Boolean = False
                            ' Frequency PA checks the anniversary against the period's own dates
                            ' and always allows payment.
                            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                                wFechaIniPeriodo = mPERIODO.FechaInicial
                                wFechaFin = mPERIODO.FechaFinal
                                wEsAniv = True
                            End If

                            ' IM and FM check the whole accumulation month but pay only in its
                            ' first period (IM) or last period (FM); any other frequency leaves
                            ' wEsAniv False and no prima is computed.
                            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                                wFechaIniPeriodo = "1/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                                wFechaFin = mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                                If mPERIODO.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then wEsAniv = True
                                If mPERIODO.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then wEsAniv = True

                            End If


                            ' f_vaca and f_pvaca are held in Integer variables, so fractional
                            ' values are rounded.
                            Dim wVac As Integer = mTRABAJADOR.f_vaca
                            Dim wPVac As Integer = mTRABAJADOR.f_pvaca

                            ' Pays when allowed, when the worker started before the window, and
                            ' when the anniversary falls inside it. The amount is f_vaca days ×
                            ' salary × f_pvaca percent, e.g. 12 × 400 × 25% = 1200.
                            If wEsAniv And wFechaInicio < wFechaIniPeriodo And wFechaIniPeriodo <= wFechaIngreAniv And wFechaFin >= wFechaIngreAniv Then
                                .Item("21").Total = wVac * mTRABAJADOR.SueldoDiario * (wPVac / 100)
                                .Item("21").Cap1 = wVac

                                ' For company key 009 a daily share (Total / 365) is kept in Cap3
                                ' and the total becomes that share times the wFIngreAniv count.
                                If mTRABAJADOR.ClaveCompania.Trim = "009" Then
                                    .Item("21").Cap3 = .Item("21").Total / 365
                                    'CALCULA LA VACACION DIARIA
                                    wFIngreAniv = DateDiff("d", "16/01/2014", wFechaInicio.Day.ToString & "/" & wFechaInicio.Month.ToString & "/" & CDate(Date.Now).Year) And (mPERIODO.FechaFinal >= wFechaInicio.Day.ToString & "/" & wFechaInicio.Month.ToString & "/" & CDate(Date.Now).Year)
                                    .Item("21").Total = .Item("21").Cap3 * wFIngreAniv

                                End If
                                '------------------------------
                                Dim wExentoAnual As Double

                                If Not mCONCEPTOSANUALES Is Nothing Then
                                    With mCONCEPTOSANUALES
                                        'BUSCA EL ACUMULADO DE EXENTO DE TODO EL AÑO
                                        With .Item("EX21")
                                            If mPERIODO.IsAnioInicio Then
                                                wExentoAnual = wExeUMA
                                            ElseIf wExeUMA.ToString.Trim = .AcumuladoAnual.ToString.Trim Then
                                                wExentoAnual = 0
                                            Else
                                                wExentoAnual = wExeUMA - .AcumuladoAnual

                                            End If
                                        End With
                                    End With

                                    If wExentoAnual < 0 Then wExentoAnual = 0

                                    If wExentoAnual > .Item("21").Total Then
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        If wExentoAnual > 0 Then
                                            .Item("EX21").Total = wExentoAnual
                                            .Item("21").Exento = wExentoAnual
                                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                        ElseIf wExentoAnual = 0 Then
                                            .Item("EX21").Total = 0
                                            .Item("21").Exento = 0
                                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento


                                        End If

                                    End If

                                    'se utiliza la variable wexentoanual para saber si es primera quincena de todo el año o una mayor
                                    '--------------------------------------------------------------
                                ElseIf wExeUMA > .Item("21").Total And .Item("21").Total > 0 Then
                                    ' Without a year collection, a positive total below the
                                    ' ceiling is fully exempt.
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("PGR1").Total += .Item("21").Total - wExeUMA
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    ' Otherwise the ceiling is exempt when the total is positive,
                                    ' and nothing when it is not.
                                    .Item("EX21").Total = IIf(.Item("21").Total > 0, wExeUMA, 0)
                                    .Item("21").Exento = .Item("EX21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If
                            ' Added to EXEN for every call not redirected above, whether or not
                            ' the anniversary branch ran.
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
    ''' Captured prima: only a captured concept 21 is recomputed, either Cap1 days priced at f_pvaca
    ''' percent (which is stored into Cap2) or Cap3 taken as an amount. Uncaptured, the existing
    ''' Total is kept and only the exempt split is redone.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim wExeUMA As Double = IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                        If .Item("21").Capturado Then
                            If .Item("21").Cap1 <> 0 Then
                                .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                            Else
                                .Item("21").Total = .Item("21").Cap3
                            End If
                        End If

                        Dim wExentoAnual As Double

                        If Not mCONCEPTOSANUALES Is Nothing Then
                            With mCONCEPTOSANUALES
                                'BUSCA EL ACUMULADO DE EXENTO DE TODO EL AÑO
                                With .Item("EX21")

                                    ' There is no text-equality check here; the remaining ceiling
                                    ' is wExeUMA minus the accumulated EX21, clamped at zero
                                    ' below.
                                    If mPERIODO.IsAnioInicio Then
                                        wExentoAnual = wExeUMA
                                    Else
                                        wExentoAnual = wExeUMA - .AcumuladoAnual
                                    End If
                                End With
                            End With

                            If wExentoAnual < 0 Then wExentoAnual = 0

                            If wExentoAnual > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                If wExentoAnual > 0 Then
                                    .Item("EX21").Total = wExentoAnual
                                    .Item("21").Exento = wExentoAnual
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = 0
                                    .Item("21").Exento = 0
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If
                        ElseIf wExeUMA > .Item("21").Total And .Item("21").Total > 0 Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("PGR1").Total += .Item("21").Total - wExeUMA
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = IIf(.Item("21").Total > 0, wExeUMA, 0)
                            .Item("21").Exento = .Item("EX21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                        ' EX21 is added to EXEN on each call.
                        .Item("EXEN").Total += .Item("EX21").Total
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prima from a prior fiscal year: a captured Cap1 is the amount, it is added to PGR1 and the
    ''' whole amount is taxable.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("21A").Capturado Then .Item("21A").Total = .Item("21A").Cap1
                .Item("PGR1").Total += .Item("21A").Total
                .Item("21A").Exento = 0 'Nomas si' es Otro
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Productivity premium: the first non-zero of Cap1, Cap2 and Cap3 becomes Total, checked
    ''' regardless of the Capturado flag; if all are zero Total keeps its previous value. The amount
    ''' is added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                Else
                    If .Item("22").Cap2 <> 0 Then
                        .Item("22").Total = .Item("22").Cap2
                    Else
                        If .Item("22").Cap3 <> 0 Then
                            .Item("22").Total = .Item("22").Cap3
                        End If
                    End If
                End If
                .Item("PGR1").Total += .Item("22").Total
                .Item("22").Exento = 0 'Nomas si' es Otro
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 is the amount; it is added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("23").Capturado Then .Item("23").Total = .Item("23").Cap1
                .Item("PGR1").Total += .Item("23").Total
                .Item("23").Exento = 0 'Nomas si' es Otro
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 is negated so the excess payment becomes a negative perception, e.g. 500
    ''' gives -500. Unlike the neighbouring concepts it is not added to PGR1.
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("24").Capturado Then
                    .Item("24").Total = .Item("24").Cap1 * -1
                End If
                .Item("24").Exento = 0 'Nomas si' es Otro
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as concept 22: the first non-zero capture wins, the total goes into PGR1 and is
    ''' fully taxable.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("25").Cap1 <> 0 Then
                    .Item("25").Total = .Item("25").Cap1
                Else
                    If .Item("25").Cap2 <> 0 Then
                        .Item("25").Total = .Item("25").Cap2
                    Else
                        If .Item("25").Cap3 <> 0 Then
                            .Item("25").Total = .Item("25").Cap3
                        End If
                    End If
                End If
                .Item("PGR1").Total += .Item("25").Total
                .Item("25").Exento = 0 'Nomas si' es Otro
                .Item("25").Gravado = .Item("25").Total - .Item("25").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rent aid prorated by days: a captured monthly amount in Cap1 is divided by a divisor and
    ''' multiplied by the days counted.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                Dim wDias As Double
                Dim wDiasMes As Integer
                wDiasMes = Date.DaysInMonth(CInt(Year(.FechaInicial)), CInt(Month(.FechaInicial)))
                With mCONCEPTOS
                    ' Days counted are DVIG + DVAC + SEPD + DPEND minus DIASF, DIASP and DIASS.
                    wDias = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                    wDias = wDias - (.Item("DIASF").Total + .Item("DIASP").Total + .Item("DIASS").Total)
                    If .Item("27").Capturado Then

                        ' Divisor is 30 for company key 008, 15 for CategoriaFactor C, otherwise
                        ' the days in the period's start month; e.g. 3000 for 15 days in a 31-day
                        ' month gives 1451.61, while for 008 it gives 1500.
                        If mTRABAJADOR.ClaveCompania.Trim() = "008" Then
                            .Item("27").Total = (.Item("27").Cap1 / 30) * wDias
                        Else
                            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                .Item("27").Total = (.Item("27").Cap1 / 15) * wDias
                            Else
                                .Item("27").Total = (.Item("27").Cap1 / wDiasMes) * wDias
                            End If
                        End If
                    End If
                    ' Uncaptured, any existing Total is still added to PGR1 and left fully
                    ' taxable.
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
