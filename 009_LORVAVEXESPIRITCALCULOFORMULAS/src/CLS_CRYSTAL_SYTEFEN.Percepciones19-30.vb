' Computes one worker's payroll perceptions for a period: Sunday premium, vacations, advance
' vacations, seventh-day vacation, vacation premium, productivity award, other perceptions and
' year-end bonus. Each method reads and writes entries of the shared concept collection, keyed by
' code. Each one fills Total for its concept and splits it into Exento and Gravado, usually
' copying the exempt part into a companion "EX" entry and in some paths adding to the EXEN, PGR1
' or PGR2 accumulators. Exempt caps come from the global gPARAMS02, using either the daily UMA or
' the minimum wage according to each concept's Exento_UMA flag. Several methods read totals that
' must already be filled, such as DVAC, DVAA, SEPVA and the "20" and "20A" totals used by the
' proportional vacation premium. Every method catches its own exceptions, shows the message in a
' message box and returns normally, keeping any fields it had already written.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.MODELOS
Imports LORVAVEX.ESPIRIT.CALCULO.OPERACIONES
Imports LORVAVEX.ESPIRIT.CALCULO.SQL
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports Procnasa.MINETRA.DATOS

Partial Public Class CLS_CRYSTAL_SYTEFEN
    Implements I_FORMULARIO


    ''' <summary>
    ''' Sunday premium: Total is Sundays times daily wage times the PrimaDominical factor, and the
    ''' exempt part is capped at one daily UMA or minimum wage per Sunday. Nothing runs unless Cap1,
    ''' Cap2 or Capturado is set, and with only Capturado set and both counts zero no inner branch
    ''' runs, so the concept keeps its prior values.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' --------------------------------------------------------  P R I M A   D O M I N I C A L
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then          'Tiene Valor del Concepto de Percepcion
                        ' Cap2 takes precedence over Cap1 and skips the worker-type, department,
                        ' job and rest-day exclusions that the Cap1 path applies. Example: Cap2 =
                        ' 2, SueldoDiario = 500, PrimaDominical = 0.25 gives Total 250; with
                        ' IMPORTE 100 the cap is 200, so Exento is 200 and Gravado is 50.
                        If .Item("19").Cap2 <> 0 Then
                            .Item("19").Total = (.Item("19").Cap2 * mTRABAJADOR.SueldoDiario) * gPARAMS02.PrimaDominical
                            Dim IMPORTE As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > (IMPORTE * .Item("19").Cap2) Then
                                .Item("EX19").Total = IMPORTE * .Item("19").Cap2
                                .Item("19").Exento = IMPORTE * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                ' TIENE EXENTO
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        ' In the Cap1 path each exclusion clears Capturado and leaves through Exit
                        ' Try, so Total, Exento and Gravado keep whatever values they had before
                        ' the call.
                        ElseIf .Item("19").Cap1 <> 0 Then ' SI ES CAPTURADO MANUALMENTE
                            ' Each exclusion list is searched for the code wrapped in commas, so
                            ' an entry matches only when the parameter string has a comma on both
                            ' sides of it; for example ",A,B," matches A but "A,B" does not.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                                ' NO APLICA A ESTE TRABAJADOR (TIPO TRABAJADOR)
                                .Item("19").Capturado = False
                                Exit Try
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                                ' NO APLICA A ESTE TRABAJADOR (DEPARTAMENTO)
                                .Item("19").Capturado = False
                                Exit Try
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                ' NO APLICA A ESTE TRABAJADOR (PUESTO)
                                .Item("19").Capturado = False
                                Exit Try
                            End If
                            ' Workers whose first or second rest day is DOMINGO get no premium;
                            ' the comparison is against that exact text after trimming.
                            If (mTRABAJADOR.Descanso1.Trim = "DOMINGO") Or (mTRABAJADOR.Descanso2.Trim = "DOMINGO") Then
                                ' NO APLICA A ESTE TRABAJADOR (DESCANSO)
                                .Item("19").Capturado = False
                                Exit Try
                            End If
                            ' Same formula and per-Sunday cap as the Cap2 branch, with Cap1 as the
                            ' Sunday count.
                            .Item("19").Total = (.Item("19").Cap1 * mTRABAJADOR.SueldoDiario) * gPARAMS02.PrimaDominical
                            Dim IMPORTE As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > (IMPORTE * .Item("19").Cap1) Then
                                .Item("EX19").Total = IMPORTE * .Item("19").Cap1
                                .Item("19").Exento = IMPORTE * .Item("19").Cap1
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                ' TIENE EXENTO
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        End If
                    End If
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation pay. When captured, Cap1 is a day count times the daily wage and is copied into
    ''' DVAC.Cap1; if Cap1 is zero, Cap2 is used as the amount. When not captured, the days come
    ''' from DVAC.Total, which must be filled before this call; if that total is zero or negative,
    ''' Total keeps its prior value.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' --------------------------------------------------------  V A C A C I O N E S
                    If .Item("20").Capturado Then 'Tiene Valor del Concepto de Percepcion y del Calculado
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

                    ' Vacation pay has no exempt part, so Gravado always equals Total.
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rules as p_20, applied to concept 20F with DVAA as the day source and as the place Cap1
    ''' is copied to.
    ''' </summary>
    Public Function p_20F_VACACIONES_ANTICIPADAS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' ----------------------------------- V A C A C I O N E S    A N T I C I P A D A S 
                    If .Item("20F").Capturado Then 'Tiene Valor del Concepto de Percepcion y del Calculado
                        If .Item("20F").Cap1 <> 0 Then
                            .Item("20F").Total = .Item("20F").Cap1 * mTRABAJADOR.SueldoDiario
                            .Item("DVAA").Cap1 = .Item("20F").Cap1
                        Else
                            .Item("20F").Total = .Item("20F").Cap2
                        End If
                    Else
                        If .Item("DVAA").Total > 0 Then
                            .Item("20F").Total = mTRABAJADOR.SueldoDiario * .Item("DVAA").Total
                            .Item("20F").Cap1 = .Item("DVAA").Total
                        End If
                    End If
                    .Item("20F").Exento = 0
                    .Item("20F").Gravado = .Item("20F").Total - .Item("20F").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20F_VACACIONES_ANTICIPADAS: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Seventh-day vacation. When captured, Cap1 is taken directly as the amount, not as days.
    ''' Otherwise the day count comes from SEPVA.Total, which must be filled first; it is stored in
    ''' Cap1 and multiplied by the daily wage. The whole amount is taxed.
    ''' </summary>
    Public Function p_20C_VACACIONSEPTIMODIA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20C").Capturado Then
                        .Item("20C").Total = .Item("20C").Cap1
                    Else
                        Dim DIAS As Double = .Item("SEPVA").Total
                        .Item("20C").Cap1 = DIAS
                        .Item("20C").Total = DIAS * mTRABAJADOR.SueldoDiario
                    End If
                    .Item("20C").Exento = 0
                    .Item("20C").Gravado = .Item("20C").Total - .Item("20C").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20C_VACACIONSEPTIMODIA : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation premium entry point. A captured value is used before any calculated one. Otherwise
    ''' gPARAMS02.TipoPrimaVacacional picks the variant: "P" proportional, "A" anniversary, "C"
    ''' captured. Any other value leaves concept 21 unchanged.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' The exempt cap is 15 daily UMA or 15 daily minimum wages; for example, a
                    ' daily UMA of 100 gives 1500.
                    Dim IMPORTE As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                    If .Item("21").Capturado Then
                        ' TIENE VALOR CAPTURADO EN CAP1 O CAP2, LO TOMA ESTE VALOR ANTES QUE EL ANIVERSARIO O EL PROPORCIONAL
                        If .Item("21").Cap1 <> 0 Then
                            ' Cap1 is a day count multiplied by the daily wage and by f_pvaca read
                            ' as a percentage, e.g. 12 × 500 × 25/100 = 1500; when Cap1 is zero,
                            ' Cap2 is used as the amount.
                            .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                        Else
                            If .Item("21").Cap2 <> 0 Then
                                .Item("21").Total = .Item("21").Cap2
                            Else
                                .Item("21").Total = 0
                            End If
                        End If
                        ' EX21 is reset first so a zero Total leaves no exempt amount. This path
                        ' compares only against the full cap for the period and ignores the exempt
                        ' already taken earlier in the year.
                        .Item("EX21").Total = 0
                        ' TIENE VALOR
                        If .Item("21").Total <> 0 Then
                            ' If the cap exceeds the total, everything is exempt; otherwise the
                            ' exempt part equals the cap. For example, cap 1500 and Total 2000
                            ' give Exento 1500 and Gravado 500.
                            If IMPORTE > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .item("21").total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                ' TIENE EXENTO
                                .Item("EX21").Total = IMPORTE
                                .Item("21").Exento = IMPORTE
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If
                    Else
                        ' Each variant does its own exempt split and adds EX21 to EXEN; Exit Try
                        ' stops the remaining type checks.
                        If gPARAMS02.TipoPrimaVacacional = "P" Then
                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            Exit Try
                        End If
                        If gPARAMS02.TipoPrimaVacacional = "A" Then
                            p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            Exit Try
                        End If
                        If gPARAMS02.TipoPrimaVacacional = "C" Then
                            p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            Exit Try
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional premium. Captured values are used in priority order: Cap1 as days, then Cap2 as
    ''' an amount, then Cap3 as a percentage of vacation pay. Otherwise f_pvaca percent of the "20"
    ''' plus "20A" totals is used, so those concepts must be computed before this method.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim IMPORTE As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                    If .Item("21").Capturado Then
                        If .Item("21").Cap1 <> 0 Then
                            .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                        Else
                            If .item("21").cap2 <> 0 Then
                                .Item("21").Total = .Item("21").Cap2
                            Else
                                If .Item("21").cap3 <> 0 Then
                                    ' Cap3 is a percentage of combined vacation pay; for example,
                                    ' "20" total 3000 plus "20A" total 1000 with Cap3 = 25 gives
                                    ' 1000.
                                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").cap3 / 100)
                                Else
                                    .Item("21").Total = 0
                                End If
                            End If
                        End If
                    Else
                        ' Example: 3000 + 0 with f_pvaca 25 gives 750. Cap1 records the combined
                        ' vacation day count.
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                        .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                    End If

                    'SE DESCUENTA EL EXENTO YA ACUMULADO EN EL AÑO PARA DETERMINAR EL GRAVADO DE LA PRIMA VAC.
                    Dim original As Double
                    ' With annual accumulators present, the cap is reduced by the EX21 exempt
                    ' already accumulated this year, except in the first period of the year, where
                    ' the full cap applies.
                    If Not mCONCEPTOSANUALES Is Nothing Then
                        Dim EXENTANUAL As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                        If mPERIODO.IsAnioInicio Then
                            original = IMPORTE
                        Else
                            ' Equality is tested on the string forms, so an accumulated amount
                            ' equal to the cap leaves nothing exempt. Example: cap 1500 and
                            ' accumulated 1200 leave 300; with Total 750, Exento is 300 and
                            ' Gravado is 450.
                            If IMPORTE.ToString = EXENTANUAL.AcumuladoAnual.ToString Then
                                original = 0
                            Else
                                original = IMPORTE - EXENTANUAL.AcumuladoAnual
                            End If
                        End If
                        ' Clamping at zero keeps an accumulated amount above the cap from
                        ' producing a negative exempt part.
                        If original < 0 Then original = 0

                        ' There are three outcomes: everything exempt when the remaining cap
                        ' exceeds Total, exempt equal to the remaining cap when some of it is
                        ' left, and nothing exempt otherwise.
                        If original > .Item("21").Total Then
                            ' TIENE TODO EXENTO
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            If (original > 0) Then
                                ' TIENE GRAVADO O CONCEPTOS NO GRAVADOS
                                .Item("EX21").Total = original
                                .Item("21").Exento = original
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                            Else
                                'NO TIENE EXENTO
                                .Item("EX21").Total = 0
                                .Item("21").Exento = 0
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If
                    Else
                        ' With no annual accumulators, the full 15-day cap is applied on every
                        ' call.
                        If IMPORTE > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("PGR1").Total += .Item("21").Total - IMPORTE
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            ' TIENE EXENTO
                            .Item("EX21").Total = IMPORTE
                            .Item("21").Exento = IMPORTE
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                    ' EXEN is an accumulator, so running this method twice in one calculation adds
                    ' EX21 twice.
                    .Item("EXEN").Total = .Item("EXEN").Total + .item("EX21").total
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Anniversary premium: it is paid only in the period whose window contains the hiring
    ''' anniversary in the period's year, and only when hiring happened before that window starts.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim YEARS As Integer = 0
            Dim MESES As Integer = 0
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim original As Double
                    Dim IMPORTE As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                    ' A FechaIngreso equal to Nothing, the default date, falls back to FechaAlta.
                    Dim fechaingreso As Date = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                    'PARA AÑO NO BISIESTO
                    If Not (mPERIODO.IsBisiesto) And fechaingreso.Day.ToString = "29" And fechaingreso.Month.ToString = "2" Then
                        fechaingreso = fechaingreso.AddDays(-1)
                    End If
                    ' The anniversary is built as day/month/Ejercicio text and converted with
                    ' CDate in the window test below.
                    Dim ANIVERSARIO As String = fechaingreso.Day.ToString & "/" & fechaingreso.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim
                    Dim FECHAINICIAL As Date
                    Dim FECHAFINAL As Date
                    Dim PROCESAR As Boolean = False
                    ' With frequency "PA", the window is the period's own dates and the premium is
                    ' always evaluated.
                    If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                        FECHAINICIAL = mPERIODO.FechaInicial
                        FECHAFINAL = mPERIODO.FechaFinal
                        PROCESAR = True
                    End If
                    ' With "IM" or "FM", the window is the whole month MesAcumula, from day 1 to
                    ' Dias_Mes. It is evaluated only in the month's first period for IM or its
                    ' last period for FM. Any other frequency leaves PROCESAR False, so nothing is
                    ' computed.
                    If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        FECHAINICIAL = CDate("1" & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
                        FECHAFINAL = CDate(mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
                        If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                            PROCESAR = True
                        End If
                        If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                            PROCESAR = True
                        End If
                    End If

                    ' YEARS is taken from f_vaca and MESES from f_pvaca, and MESES is used below
                    ' as a percentage.
                    YEARS = mTRABAJADOR.f_vaca : MESES = mTRABAJADOR.f_pvaca
                    ' Example: hired 15/3/2015, Ejercicio 2024, PA window 11/3/2024 to 17/3/2024.
                    ' The hiring date is before the window start and 15/3/2024 falls inside, so
                    ' the premium is paid. A worker hired inside the same window fails the first
                    ' test.
                    If PROCESAR And (fechaingreso < FECHAINICIAL) And (FECHAINICIAL <= CDate(ANIVERSARIO)) And (FECHAFINAL >= CDate(ANIVERSARIO)) Then
                        ' Example: YEARS 12, SueldoDiario 500, MESES 25 gives 1500; Cap1 stores
                        ' YEARS.
                        .Item("21").Total = YEARS * mTRABAJADOR.SueldoDiario * (MESES / 100)
                        .Item("21").Cap1 = YEARS
                        ' The annual-exempt reduction, clamp and three-way split follow the same
                        ' rules as the proportional variant.
                        If Not mCONCEPTOSANUALES Is Nothing Then
                            Dim EXENTANUAL As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                            If mPERIODO.IsAnioInicio Then
                                original = IMPORTE
                            Else
                                If IMPORTE.ToString.Trim = EXENTANUAL.AcumuladoAnual.ToString.Trim Then
                                    original = 0
                                Else
                                    original = IMPORTE - EXENTANUAL.AcumuladoAnual
                                End If
                            End If
                            If original < 0 Then original = 0
                            If original > .Item("21").Total Then
                                ' TIENE TODO EXENTO
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                If (original > 0) Then
                                    ' TIENE GRAVADO O CONCEPTOS NO GRAVADOS
                                    .Item("EX21").Total = original
                                    .Item("21").Exento = original
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    'NO TIENE EXENTO
                                    .Item("EX21").Total = 0
                                    .Item("21").Exento = 0
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If
                        Else
                            ' With no annual accumulators, the part above the cap is added to PGR1
                            ' as well as to Gravado.
                            If .Item("21").Total > IMPORTE Then
                                .Item("EX21").Total = IMPORTE
                                .Item("PGR1").Total += .Item("21").Total - IMPORTE
                                .Item("21").Exento = IMPORTE
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                ' TIENE EXENTO
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If
                    End If
                    ' EXEN is incremented even when the premium was not processed, by whatever
                    ' EX21.Total holds at that point.
                    .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX21").Total
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured variant: it computes only when Capturado is set or Cap3 is nonzero. With both Cap1
    ''' and Cap2 nonzero, Total is days × daily wage × Cap2 percent; otherwise Cap3 is the amount.
    ''' If neither condition holds, Total keeps its prior value but the exempt split below still
    ''' runs on it.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim IMPORTE As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                    If .Item("21").Capturado Or .Item("21").Cap3 <> 0 Then
                        If .Item("21").Cap1 <> 0 AndAlso .Item("21").Cap2 <> 0 Then
                            .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                        Else
                            .Item("21").Total = .Item("21").Cap3
                        End If
                    End If
                    If Not mCONCEPTOSANUALES Is Nothing Then
                        Dim EXENTANUAL As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                        Dim original As Double
                        If mPERIODO.IsAnioInicio Then
                            original = IMPORTE
                        Else
                            ' Here the accumulated exempt is subtracted directly, without the
                            ' string equality test, and the clamp below handles overshoot.
                            original = IMPORTE - EXENTANUAL.AcumuladoAnual
                        End If
                        If original < 0 Then original = 0
                        If original > .Item("21").Total Then
                            ' TIENE TODO EXENTO
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            If (original > 0) Then
                                ' TIENE GRAVADO O CONCEPTOS NO GRAVADOS
                                .Item("EX21").Total = original
                                .Item("21").Exento = original
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                'NO TIENE EXENTO
                                .Item("EX21").Total = 0
                                .Item("21").Exento = 0
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If
                    Else
                        ' With no annual accumulators, the full cap applies and PGR1 is not
                        ' touched.
                        If IMPORTE > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            ' TIENE EXENTO
                            .Item("EX21").Total = IMPORTE
                            .Item("21").Exento = IMPORTE
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                    .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX21").Total
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Productivity award: when captured, Cap1 is the amount; otherwise Total keeps its prior
    ''' value. The whole amount is taxed.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("22").Capturado Then
                    .Item("22").Total = .Item("22").Cap1
                End If
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Other perceptions follow the same pattern as the productivity award: Cap1 is used as the
    ''' amount when captured, and everything is taxed.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("29").Capturado Then
                    .Item("29").Total = .Item("29").Cap1
                End If
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Year-end bonus; it is Overridable, so a derived class can replace it. When captured, Cap1 is
    ''' days times the daily wage, else Cap2 is the amount, else zero. When not captured, Total is
    ''' also Cap1 times the daily wage, so Cap1 must already hold the day count.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim IMPORTE As Double
            If (mCONCEPTOS.Item("30").Capturado) Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                Else
                    If mCONCEPTOS.Item("30").Cap2 <> 0 Then
                        mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                    Else
                        mCONCEPTOS.Item("30").Total = 0
                    End If
                End If
            Else
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If
            ' The cap is 30 daily UMA or minimum wages, reduced by the EX30 exempt accumulated
            ' this year in mANUALES and clamped at zero; when the string forms of the two are
            ' equal, nothing remains.
            IMPORTE = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            ' Example: daily UMA 100 gives a cap of 3000; with 2000 accumulated, 1000 remains; a
            ' bonus of 7500 then gives EX30 1000 and Gravado 6500.
            If CStr(IMPORTE) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                IMPORTE = 0
            Else
                IMPORTE = IMPORTE - mANUALES.Item("EX30").AcumuladoAnual

            End If
            IMPORTE = IIf(IMPORTE <= 0, 0, IMPORTE)
            ' PGR2 accumulates the taxed part of the bonus; in the fully exempt branch the amount
            ' added is zero.
            If mCONCEPTOS.Item("30").Total > IMPORTE Then
                mCONCEPTOS.Item("EX30").Total = IMPORTE
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = IMPORTE
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

End Class
