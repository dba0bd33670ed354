' Calculates payroll earning concepts 19 through 30 for one worker and period, writing Total,
' Exento and Gravado into the shared concept collection, which is keyed by string codes. Each
' routine reads captured inputs (Capturado, Cap1, Cap2, Cap3), the worker's daily wage and the
' global parameters in gPARAMS02. Routines with a tax-exempt limit also fill a companion "EX.."
' concept, and some add into the running concepts "PGR1", "PGR2" or "EXEN". The vacation routines
' take day counts from "DVAC", "DVAA" and "SEPVA", and the proportional vacation premium reads the
' "20" and "20A" totals, so those concepts need to be computed first. Each routine catches its own
' errors and shows them in a message box, so a failure can leave concepts partly updated.
Imports System.Math
Imports System.Data
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Data.SqlClient
Imports System.Convert
Imports System.Linq

Partial Public Class CLS_NOMINA_BASE
	Implements I_FORMULARIO


    ''' <summary>
    ''' Sunday premium: total is the number of Sundays times the daily wage times the PrimaDominical
    ''' rate, and the exempt part is capped at one UMA or one minimum wage per Sunday. Cap2 takes
    ''' precedence over Cap1. Example: Cap1=2, SueldoDiario=500, PrimaDominical=0.25 gives Total
    ''' 250. With a daily cap of 100, the limit is 200, so Exento is 200 and Gravado is 50.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
		With mTRABAJADOR
			With mCONCEPTOS
                ' Plain Or evaluates every operand, so concept "19" must exist in the collection
                ' even when it was not captured.
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                    ' The Cap2 path skips the worker type, department, position and rest-day
                    ' exclusions that apply to the Cap1 path below.
                    If .Item("19").Cap2 <> 0 Then
                        .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim v_monto As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If .Item("19").Total > v_monto * .Item("19").Cap2 Then
                            .Item("EX19").Total = v_monto * .Item("19").Cap2
                            .Item("19").Exento = v_monto * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ElseIf .Item("19").Cap1 <> 0 Then
                        ' Each exclusion parameter is a comma-delimited list. Wrapping the key in
                        ' commas keeps "1" from matching "10", so the list must also begin and end
                        ' with a comma for its first and last entries to match. An excluded worker
                        ' only has Capturado cleared, and any earlier Total is left as it was.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then .Item("19").Capturado = False : Exit Function
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then .Item("19").Capturado = False : Exit Function
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then .Item("19").Capturado = False : Exit Function

                        ' The rest-day match is exact and case-sensitive against the uppercase
                        ' text "DOMINGO".
                        If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then .Item("19").Capturado = False : Exit Function

                        .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim v_monto As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If .Item("19").Total > v_monto * .Item("19").Cap1 Then
                            .Item("EX19").Total = v_monto * .Item("19").Cap1
                            .Item("19").Exento = v_monto * .Item("19").Cap1
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    End If
                End If
            End With
		End With

		Exit Function
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
		End Try

	End Function

	''' <summary>
	''' Vacation pay is fully taxed. When captured, Cap1 is days times the daily wage, and those
	''' days are copied to "DVAC".Cap1 so the day concept agrees. Otherwise Cap2 is taken as the
	''' amount. When not captured, "DVAC".Total supplies the days and is stored back into Cap1. If
	''' that total is zero or negative, Total keeps its previous value.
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
                .Item("20").Exento = 0
                .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
            End With
        End With

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Same scheme as concept 20, applied to advance vacations with "DVAA" as the day concept.
    ''' </summary>
    Public Function p_20F_VACACIONES_ANTICIPADAS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR

                With mCONCEPTOS
                    If .Item("20F").Capturado Then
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
    ''' The captured path uses Cap1 directly as the amount and does not multiply it by the wage. The
    ''' automatic path treats "SEPVA".Total as days and pays them at the daily wage. The result is
    ''' fully taxed.
    ''' </summary>
    Public Function p_20C_VACACIONSEPTIMODIA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("20C").Capturado Then
                        .Item("20C").Total = .Item("20C").Cap1
                    Else
                        Dim v_sep_dias As Double = .Item("SEPVA").Total

                        .Item("20C").Cap1 = v_sep_dias
                        .Item("20C").Total = v_sep_dias * mTRABAJADOR.SueldoDiario
                    End If

                    .Item("20C").Exento = 0
                    .Item("20C").Gravado = .Item("20C").Total - .Item("20C").Exento

                End With
            End With

            Exit Function

        Catch ex As Exception
            MessageBox.Show("p_20C_VACACIONSEPTIMODIA : " & ex.Message)
        End Try

    End Function

	''' <summary>
	''' Entry point for the vacation premium. v_monto is the exempt limit of 15 days of UMA or
	''' minimum wage. A captured value is computed here directly. Otherwise the TipoPrimaVacacional
	''' parameter chooses the proportional ("P"), anniversary ("A") or captured ("C") variant, and
	''' any other value leaves the concept untouched. Since the variants are only called when
	''' Capturado is false, the "C" variant then responds only to Cap3.
	''' </summary>
	Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
		With mTRABAJADOR
			With mCONCEPTOS

				Dim v_monto As Double
				v_monto = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

				'Si se capturo el Concepto Manual
				If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then
                        ' f_pvaca is a percentage. Example: 6 days at a wage of 500 with f_pvaca
                        ' 25 gives 750.
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    Else
                        .Item("21").Total = 0
                    End If
                    ' This captured branch caps the exemption against v_monto alone, without the
                    ' annual accumulation, and it does not add to "EXEN".
                    .Item("EX21").Total = 0

                    If .Item("21").Total <> 0 Then


                        ' Example: v_monto 1500 and Total 2000 give Exento 1500 and Gravado 500.
                        ' With Total 1000 the whole amount is exempt.
                        If v_monto > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = v_monto
                            .Item("21").Exento = v_monto
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If

                    End If

                ElseIf gPARAMS02.TipoPrimaVacacional = "P" Then

                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then

                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then

                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                End If

			End With

		End With

		Exit Function

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try

    End Function

	''' <summary>
	''' The premium is a percentage of the vacation pay already computed in concepts "20" and "20A".
	''' Its exemption is the 15-day limit reduced by what "EX21" has accumulated in the year, except
	''' in the first period of the year, where the full limit applies. The exempt part is added to
	''' "EXEN", so this should run once per calculation.
	''' </summary>
	Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    Dim v_monto As Double
                    v_monto = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                    'Si se capturo el Concepto Manual
                    If .Item("21").Capturado Then
                        If .Item("21").Cap1 <> 0 Then
                            .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                        ElseIf .Item("21").Cap2 <> 0 Then
                            .Item("21").Total = .Item("21").Cap2
                        ElseIf .Item("21").Cap3 <> 0 Then
                            ' Cap3 is a percentage applied to the vacation pay. Example: "20" at
                            ' 5000 plus "20A" at 0 with Cap3 = 25 gives 1250.
                            .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                        Else
                            .Item("21").Total = 0
                        End If
                    Else
                        ' The day count stored in Cap1 is the sum of the days paid in "20" and
                        ' "20A".
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                        .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                    End If

                    Dim v_acumulado_anual As CLS_CONCEPTO

                    If mCONCEPTOSANUALES IsNot Nothing Then
                        v_acumulado_anual = mCONCEPTOSANUALES.Item("EX21")

                        Dim v_exento As Double

                        ' When the limit and the annual accumulation print identically, the
                        ' remainder is forced to exactly zero instead of being left as a tiny
                        ' floating-point difference. Example: limit 1500 with 1000 accumulated
                        ' leaves 500 exempt for this period.
                        If mPERIODO.IsAnioInicio Then v_exento = v_monto Else If v_monto.ToString = v_acumulado_anual.AcumuladoAnual.ToString Then v_exento = 0 Else v_exento = v_monto - v_acumulado_anual.AcumuladoAnual
                        If v_exento < 0 Then v_exento = 0

                        ' Continuing the example: a Total of 1250 against a remainder of 500 falls
                        ' into the middle branch, giving Exento 500 and Gravado 750.
                        If v_exento > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf v_exento > 0 Then

                            .Item("EX21").Total = v_exento
                            ' Only this middle branch adds the taxed excess to "PGR1". When the
                            ' remainder is zero, the whole amount becomes Gravado but "PGR1" is
                            ' not increased.
                            .Item("PGR1").Total += (.Item("21").Total - v_exento)

                            .Item("21").Exento = v_exento
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = 0
                            .Item("21").Exento = 0
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If

                    Else
                        ' Without annual data the exemption is capped by the 15-day limit alone.
                        ' In this first branch the "PGR1" addition is always zero, because "EX21"
                        ' equals Total.
                        If v_monto > .Item("21").Total And .Item("21").Total > 0 Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("PGR1").Total += (.Item("21").Total - .Item("EX21").Total)
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            ' Min also covers a zero or negative Total. For example, a Total of
                            ' -100 gives an exempt amount of -100.
                            .Item("EX21").Total = Min(v_monto, .Item("21").Total)
                            .Item("21").Exento = .Item("EX21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If

                    End If

                    ' Adds the exempt amount to "EXEN" even when every path above left it at zero,
                    ' so calling this twice double-counts the amount.
                    .Item("EXEN").Total += .Item("EX21").Total
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pays the vacation premium only in the period whose window contains this year's hire
    ''' anniversary. Days and percentage come from dbTIPOSINTEGRACION, looked up by worker type and
    ''' years of service. The window and the active flag depend on Frecuencia_PrimaVac. When the
    ''' period is not active, only the existing "EX21".Total is added to "EXEN".
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    Dim v_dias_vaca As Integer = 0
                    Dim v_prima_vaca As Integer = 0

                    'Calculo Prima Vacacional CALCULADO
                    Dim v_monto As Double
                    v_monto = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                    ' A date literal holding only a time compares equal to the default Date value,
                    ' so a worker with no FechaIngreso falls back to FechaAlta.
                    Dim v_fecha_ingreso As Date = IIf(mTRABAJADOR.FechaIngreso = #12:00:00 AM#, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                    ' A 29 February hire date moves to the 28th in non-leap periods, so the
                    ' anniversary string built below is a valid date.
                    If Not (mPERIODO.IsBisiesto) And v_fecha_ingreso.Day.ToString = "29" And v_fecha_ingreso.Month.ToString = "2" Then
                        v_fecha_ingreso = v_fecha_ingreso.AddDays(-1)
                    End If

                    ' Builds the anniversary as day/month/year text. CDate parses it under the
                    ' current culture, so that culture must read the day first.
                    Dim v_criterio_fecha As String = v_fecha_ingreso.Day.ToString & "/" & v_fecha_ingreso.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim
                    'PARA PRIMA VACACIONAL
                    Dim v_fecha_inicial As Date
                    Dim v_fecha_final As Date
                    Dim v_activo As Boolean = False

                    ' "PA" uses the period's own dates as the window and is active in every
                    ' period.
                    If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                        v_fecha_inicial = mPERIODO.FechaInicial
                        v_fecha_final = mPERIODO.FechaFinal
                        v_activo = True
                    End If

                    ' "IM" and "FM" use the whole accumulation month as the window. The premium is
                    ' paid only in the first period of the month ("IM") or the last ("FM"). Any
                    ' other frequency leaves v_activo False.
                    If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        v_fecha_inicial = "1/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                        v_fecha_final = CDate(CStr(mPERIODO.Dias_Mes) & "/" & CStr(mPERIODO.MesAcumula) & "/" & CStr(mPERIODO.Ejercicio))
                        If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then v_activo = True
                        If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then v_activo = True
                    End If

                    ' The worker must be hired before the window starts, and the anniversary must
                    ' fall inside the window, both ends included. Example: hired 15/3/2018 with a
                    ' 2024 March window of 1/3–31/3 puts the anniversary at 15/3/2024, inside the
                    ' window.
                    If v_activo = True And v_fecha_ingreso < v_fecha_inicial And v_fecha_inicial <= CDate(v_criterio_fecha) And v_fecha_final >= CDate(v_criterio_fecha) Then
                        ' Seniority counts days from hire to two months before the period start,
                        ' divides by 365, truncates and adds one. Example: 15/3/2018 to 1/1/2024
                        ' is 2118 days, which gives 5.80, truncated to 5, plus one for 6 years.
                        Dim v_anios As Double = DateDiff(DateInterval.Day, v_fecha_ingreso, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                        v_anios = Math.Truncate(CDec(v_anios))
                        v_anios = v_anios + 1

                        ' The seniority is compared as text against the antiguedad column, and
                        ' single quotes in the worker type are doubled so the filter string stays
                        ' valid. When no row matches, days and percentage stay 0, and so does
                        ' Total.
                        Dim v_registro() As DataRow = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & CStr(v_anios) & "'")
                        If v_registro.Length > 0 Then
                            v_dias_vaca = v_registro(0).Item("dias_vacaciones")
                            v_prima_vaca = v_registro(0).Item("porcentaje_prima")
                        End If

                        ' Example: 12 days at a wage of 500 with a 25 percent premium gives 1500,
                        ' and Cap1 records the 12 days.
                        .Item("21").Total = v_dias_vaca * mTRABAJADOR.SueldoDiario * (v_prima_vaca / 100)
                        .Item("21").Cap1 = v_dias_vaca

                        Dim v_exento As Double
                        Dim v_acumulado_anual As CLS_CONCEPTO

                        If mCONCEPTOSANUALES IsNot Nothing Then
                            v_acumulado_anual = mCONCEPTOSANUALES.Item("EX21")

                            ' Uses the same remaining-annual-exemption rule as the proportional
                            ' variant. Unlike that variant, this annual path never adds anything
                            ' to "PGR1".
                            If mPERIODO.IsAnioInicio Then v_exento = v_monto Else If CStr(v_monto).Trim = CStr(v_acumulado_anual.AcumuladoAnual).Trim Then v_exento = 0 Else v_exento = v_monto - v_acumulado_anual.AcumuladoAnual
                            If v_exento < 0 Then v_exento = 0

                            If v_exento > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            ElseIf v_exento > 0 Then
                                .Item("EX21").Total = v_exento
                                .Item("21").Exento = v_exento
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            ElseIf v_exento = 0 Then
                                .Item("EX21").Total = 0
                                .Item("21").Exento = 0
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If

                        Else

                            ' Without annual data the exempt part is Min(limit, Total). The "PGR1"
                            ' addition here adds zero, because "EX21" equals Total.
                            If v_monto > .Item("21").Total And .Item("21").Total > 0 Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("PGR1").Total += (.Item("21").Total - .Item("EX21").Total)
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = Min(v_monto, .Item("21").Total)
                                .Item("21").Exento = .Item("EX21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If

                        End If

                    End If

                    ' Runs whether or not the period was active, so an inactive period adds
                    ' whatever "EX21".Total already holds.
                    .Item("EXEN").Total += .Item("EX21").Total

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the premium from captured figures: Cap1 days at the daily wage times Cap2 percent
    ''' when both are non-zero, otherwise Cap3 as a fixed amount. When neither Capturado nor Cap3 is
    ''' set, Total keeps its previous value but the exemption split below still runs.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    Dim v_monto As Double
                    v_monto = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                    If .Item("21").Capturado Or .Item("21").Cap3 <> 0 Then
                        If .Item("21").Cap1 <> 0 AndAlso .Item("21").Cap2 <> 0 Then
                            .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                        Else
                            .Item("21").Total = .Item("21").Cap3
                        End If

                    End If

                    Dim v_acumulado_anual As CLS_CONCEPTO
                    Dim v_exento As Double

                    If mCONCEPTOSANUALES IsNot Nothing Then
                        v_acumulado_anual = mCONCEPTOSANUALES.Item("EX21")

                        ' No string-equality shortcut is used here, so the remainder is simply the
                        ' limit minus the accumulated amount, with negative results clamped to
                        ' zero.
                        If mPERIODO.IsAnioInicio Then v_exento = v_monto Else v_exento = v_monto - v_acumulado_anual.AcumuladoAnual
                        If v_exento < 0 Then v_exento = 0

                        ' The else branch assigns the remainder even when it is zero, which makes
                        ' the whole Total taxable. This variant never touches "PGR1".
                        If v_exento > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = v_exento
                            .Item("21").Exento = v_exento
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    Else
                        If v_monto > .Item("21").Total And .Item("21").Total > 0 Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = Min(v_monto, .Item("21").Total)
                            .Item("21").Exento = .Item("EX21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If

                    ' As in the other variants, "EXEN" grows on every call.
                    .Item("EXEN").Total += .Item("EX21").Total

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try

    End Function

	''' <summary>
	''' Productivity bonus: a captured Cap1 is the amount, otherwise the existing Total is kept. It
	''' is fully taxed.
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

		Exit Function

        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_ : " & ex.Message)
        End Try

    End Function

	''' <summary>
	''' Other earnings follow the same rule as concept 22: a captured Cap1 is the amount and the
	''' whole Total is taxed.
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

		Exit Function

        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try

    End Function

	''' <summary>
	''' Christmas bonus, exempt up to 30 days of UMA or minimum wage, less the exempt "EX30" amount
	''' already accumulated in the year. mANUALES must hold "EX30", or the failure ends up in the
	''' message box. The taxed excess is added to "PGR2".
	''' </summary>
	Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            If mCONCEPTOS.Item("30").Capturado Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                ' When not captured, Cap1 is still read as a day count and paid at the daily wage.
                ' A Cap1 of zero gives a Total of zero.
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If


            Dim v_monto As Double
            v_monto = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

            'Si es Pago Anual Restarle Manual 
            If CStr(v_monto) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                v_monto = 0
            Else
                v_monto -= mANUALES.Item("EX30").AcumuladoAnual
            End If

            ' Clamps the remaining exemption to zero when earlier payments exceeded the annual
            ' limit.
            v_monto = IIf(v_monto <= 0, 0, v_monto)

            ' Continuing the example: a Total of 5000 against 2000 remaining gives Exento 2000,
            ' Gravado 3000, and 3000 added to "PGR2".
            If mCONCEPTOS.Item("30").Total > v_monto Then
                mCONCEPTOS.Item("EX30").Total = v_monto
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = v_monto
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                ' Adds zero in this branch, because "EX30" has just been set equal to Total.
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)

                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

End Class
