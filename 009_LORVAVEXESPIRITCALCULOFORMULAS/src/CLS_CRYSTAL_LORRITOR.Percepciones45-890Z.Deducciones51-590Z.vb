' Computes payroll concept amounts for one worker and one period by reading and writing entries of
' a concept collection keyed by code strings such as "45", "51" or "PGR1". Each routine receives
' the worker, the period and the current collection. Some routines also receive a second
' collection whose AcumuladoMensual values are added to the current totals. Results are written
' back as Total, Exento and Gravado into the same collection, so later routines see what earlier
' ones wrote. The routines for 45, 50 and 56B add into "PSGR" or "PGR1", which d_51_ISPT_ reads as
' its tax base, so those routines must run before it. Each routine catches its own errors and
' shows them in a message box, leaving the collection as it stood when the error occurred.
Option Explicit On
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CONSULTAS
Imports LORVAVEX.ESPIRIT.LOGICA
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_TIEMPO
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.FUNCIONES_FORM_CAL
Imports LORVAVEX.ESPIRIT.LOGICA.FUNCIONES_KARDEX
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CATALOGOS
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.LOGICA_CALCULO
Imports LORVAVEX.ESPIRIT.LOGICA.AUTORIZACIONES_MOVIMIENTOS

Partial Public Class CLS_CRYSTAL_LORRITOR
	Implements I_FORMULARIO

#Region "VALES DE  DESPENSA  WorkFlex Completado"

	''' <summary>
	''' Computes concept 45 and its exempt part. When 45 is captured, the amount comes from Cap1.
	''' Otherwise it comes from a formula chosen by CategoriaFactor, ClaveCompania and TipoFactor,
	''' and is then capped by vTopeFinal. The exempt part is the smaller of the amount and the
	''' remaining ceiling held in vValesDespensa.
	''' </summary>
	Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
							ByVal mPERIODO As CLS_PERIODO,
							ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
							ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
							ByVal mSALDOS As CLS_SALDOS_COLLECTION,
							ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		' Declared outside Try so that the Catch message can include the worker's Clave.
		Dim xTRABAJADOR As CLS_TRABAJADORc
		Try
			Dim xPERIODO = mPERIODO
			xTRABAJADOR = mTRABAJADOR
			Dim xCONCEPTOS = mCONCEPTOS
			Dim xCONCEPTOS_MANUAL = mANUALES

			Dim vSueldoDiario As Double
			Dim vValesDespensa As Double
			Dim vTopeFinal As Double
			Dim vDiasTotalAcumulado As Double
			Dim vDiasTotal As Double

			vDiasTotal += xCONCEPTOS("DVIG").Total
			vDiasTotal += xCONCEPTOS("DVAC").Total
			vDiasTotal += xCONCEPTOS("SEPD").Total
			vDiasTotal += xCONCEPTOS("DPEND").Total

			' Subtracting (DAUS - DIASO) removes the DAUS days but adds the DIASO days back. For
			' example, DAUS 2 and DIASO 1 lower the count by 1.
			vDiasTotal -= xCONCEPTOS("DAUS").Total - xCONCEPTOS("DIASO").Total

			' When the hire date falls inside the period, the summed count is replaced by the
			' inclusive calendar days from hire to period end. For example, hiring on day 10 of a
			' period that ends on day 15 gives 6.
			If xTRABAJADOR.FechaIngreso >= xPERIODO.FechaInicial And xTRABAJADOR.FechaIngreso <= xPERIODO.FechaFinal Then
				vDiasTotal = DateDiff(DateInterval.Day, xTRABAJADOR.FechaIngreso, xPERIODO.FechaFinal) + 1
			End If

			' Applies the same netting to the second collection's monthly accumulations. The
			' result is only used through vDiasTotalFinal in the month-end formulas.
			vDiasTotalAcumulado += xCONCEPTOS_MANUAL("DVIG").AcumuladoMensual
			vDiasTotalAcumulado += xCONCEPTOS_MANUAL("DVAC").AcumuladoMensual
			vDiasTotalAcumulado += xCONCEPTOS_MANUAL("SEPD").AcumuladoMensual
			vDiasTotalAcumulado += xCONCEPTOS_MANUAL("DPEND").AcumuladoMensual

			vDiasTotalAcumulado -= xCONCEPTOS_MANUAL("DAUS").AcumuladoMensual - xCONCEPTOS_MANUAL("DIASO").AcumuladoMensual

			Dim vDiasTotalFinal As Double = vDiasTotal + vDiasTotalAcumulado

			Dim vValesDespensa2 As Double
			Dim vFactorVales As Double
			Dim vValeExento As Double

			' Number of days in the calendar month of FechaInicial, such as 28 for a non-leap
			' February. It is used as the divisor when prorating fixed monthly amounts.
			Dim vDiasMes = DateTime.DaysInMonth(Year(xPERIODO.FechaInicial), Month(xPERIODO.FechaInicial))

			' Two separate switches pick the daily base. The string AplicaUma = "SI" picks it
			' here, and the boolean Exento_UMA picks it on the next line.
			vSueldoDiario = IIf(xCONCEPTOS("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

			Dim vSueldoTopadoUma As Double = IIf(mCONCEPTOS("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

			' Upper limit on the computed amount. For example, a base of 100 with 2 DPEND days
			' gives 100 × 17 = 1700.
			vTopeFinal = vSueldoDiario * (15 + xCONCEPTOS("DPEND").Total)

			' Exempt ceiling for this run: 30 days of the base minus the EX49 already accumulated
			' this month, floored at zero. For example, a base of 100 gives 3000, and 2500
			' accumulated leaves 500.
			vValesDespensa = vSueldoTopadoUma * 30

			vValesDespensa -= xCONCEPTOS_MANUAL("EX49").AcumuladoMensual

			vValesDespensa = IIf(vValesDespensa <= 0, 0, vValesDespensa)

			vValesDespensa2 = 0.0#

			' On the captured path Cap1 is taken as is and is not limited by vTopeFinal; only the
			' exempt part is bounded.
			If xCONCEPTOS("45").Capturado = True Then
				If xCONCEPTOS("45").Cap1 <> 0 Then
					vValesDespensa2 = xCONCEPTOS("45").Cap1
				Else
					vValesDespensa2 = 0.0#
				End If
				If vValesDespensa2 > vValesDespensa Then
					vValeExento = vValesDespensa
				Else
					vValeExento = vValesDespensa2
				End If
			Else


				If xTRABAJADOR.CategoriaFactor.Trim = "S" Then

					' Companies other than these five multiply SueldoDiario by the day count and
					' the ValesDespensaSp factor.
					If xTRABAJADOR.ClaveCompania.Trim <> "009" _
			And xTRABAJADOR.ClaveCompania.Trim <> "012" _
			And xTRABAJADOR.ClaveCompania.Trim <> "002" _
			And xTRABAJADOR.ClaveCompania.Trim <> "003" _
			And xTRABAJADOR.ClaveCompania.Trim <> "006" Then
						vFactorVales = gPARAMS02.ValesDespensaSp
						vValesDespensa2 = xTRABAJADOR.SueldoDiario * vDiasTotal * vFactorVales
					Else

						' The five listed companies each have their own rule. When none of the
						' conditions match, for example company 006 outside a month end,
						' vValesDespensa2 stays 0 and nothing is written at the end.
						If xTRABAJADOR.ClaveCompania.Trim = "009" And xTRABAJADOR.TipoFactor.Trim = "SPB" Then
							' Fixed monthly amount prorated by days. For example, 135 / 30 × 15 =
							' 67.5 in a 30-day month with 15 days.
							vValesDespensa2 = 135 / vDiasMes * vDiasTotal
						End If

						If xTRABAJADOR.ClaveCompania.Trim = "009" And xTRABAJADOR.TipoFactor.Trim = "SNB" Then
							vValesDespensa2 = 350 / vDiasMes * vDiasTotal
						End If

						If xTRABAJADOR.ClaveCompania.Trim = "012" Then
							' Prorates by the period's Dias rather than by the days in the month,
							' and adds DIASO days to the count.
							vValesDespensa2 = (gPARAMS02.ValesDespensaSc / xPERIODO.Dias) * (vDiasTotal + xCONCEPTOS("DIASO").Total)
						End If

						If xTRABAJADOR.ClaveCompania.Trim = "006" And xPERIODO.IsMesFin = True Then
							' Prorates what remains of 250 after the month's accumulated concept
							' 45 over vDiasTotalFinal days. The current and accumulated DIASO
							' totals are then added outside the division. For example, (250 − 100)
							' / 30 × 30 + 1 = 151.
							vValesDespensa2 = ((250 - xCONCEPTOS_MANUAL("45").AcumuladoMensual) / vDiasMes) * vDiasTotalFinal + (xCONCEPTOS("DIASO").Total + xCONCEPTOS_MANUAL("DIASO").AcumuladoMensual)
						End If


						' SPA needs at least 21 final days, while SNA on the next rule needs more
						' than 21. Exactly 21 days therefore qualifies only SPA.
						If xTRABAJADOR.ClaveCompania.Trim = "002" And xPERIODO.IsMesFin = True And xTRABAJADOR.TipoFactor.Trim = "SPA" And vDiasTotalFinal >= 21 Then
							vValesDespensa2 = 440.0#
						End If

						If xTRABAJADOR.ClaveCompania.Trim = "002" And xPERIODO.IsMesFin = True And xTRABAJADOR.TipoFactor.Trim = "SNA" And vDiasTotalFinal > 21 Then
							vValesDespensa2 = 470.0#
						End If

						If xTRABAJADOR.ClaveCompania.Trim = "003" And xPERIODO.IsMesFin = True Then
							vValesDespensa2 = (530 / vDiasMes) * vDiasTotalFinal
						End If

					End If

				ElseIf xTRABAJADOR.ClaveCompania.Trim <> "009" Then
					' For category other than "S" and company other than 009: SueldoDiario × (days
					' + DIASO) × ValesDespensaCp.
					vFactorVales = gPARAMS02.ValesDespensaCp
					vValesDespensa2 = xTRABAJADOR.SueldoDiario * (vDiasTotal + xCONCEPTOS("DIASO").Total) * vFactorVales

				ElseIf xTRABAJADOR.ClaveCompania.Trim = "009" Then
					' Company 009 outside category "S" gets 8% of the daily salary per counted
					' day.
					vValesDespensa2 = (xTRABAJADOR.SueldoDiario * 0.08) * vDiasTotal

				End If


				' Both limits apply on the formula path. For example, an amount of 1800 with a
				' tope of 1700 and 500 of exempt ceiling remaining gives a total of 1700 and an
				' exempt part of 500.
				If vValesDespensa2 > vTopeFinal Then
					vValesDespensa2 = vTopeFinal
				End If
				If vValesDespensa2 > vValesDespensa Then
					vValeExento = vValesDespensa
				Else
					vValeExento = vValesDespensa2
				End If


			End If


			' Only a positive amount is written. Otherwise 45, 49, EX49 and PSGR keep whatever
			' values they already held.
			If vValesDespensa2 > 0 Then
				xCONCEPTOS("45").Total = vValesDespensa2

				xCONCEPTOS("45").Exento = vValeExento

				xCONCEPTOS("49").Total = vValeExento

				' EX49 is the code whose monthly accumulation reduces the exempt ceiling at the
				' start of this routine.
				xCONCEPTOS("EX49").Total = vValeExento


				' The taxable excess (total minus exempt) is added into PSGR, which d_51_ISPT_
				' uses as part of its tax base. Because the line uses +=, PSGR grows on each run
				' over the same collection.
				xCONCEPTOS("PSGR").Total += xCONCEPTOS("45").Total - xCONCEPTOS("45").Exento

			End If

		Catch ex As Exception
			MessageBox.Show("p_45_VALES_DESPENSA_ (" & xTRABAJADOR.Clave.Trim & "): " & ex.Message)

		End Try
	End Function

#End Region

#Region "COMPLEMENTO CAMBIO DE REGIMEN"
	''' <summary>
	''' Computes concept 45A. It is reset to 0 first, so any captured case matching no company rule
	''' ends at 0.
	''' </summary>
	Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc,
							ByVal mPERIODO As CLS_PERIODO,
							ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
							ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
							ByVal mSALDOS As CLS_SALDOS_COLLECTION,
							ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			Dim xCONCEPTOS = mCONCEPTOS
			Dim xTRABAJADOR = mTRABAJADOR
			Dim xCONCEPTOS_MANUAL = mANUALES
			Dim xPERIODO = mPERIODO

			xCONCEPTOS("45A").Total = 0
			xTRABAJADOR.LoadKardexBasico()

			Dim vDiasMes As Double = DateTime.DaysInMonth(Year(xPERIODO.FechaInicial), Month(xPERIODO.FechaInicial))
			Dim vDiasTotal, vDiasTotalAcumulado As Double

			' Day count is DVIG + DVAC + SEPD + DPEND − DAUS + DIASO, taken from current totals
			' only.
			vDiasTotal += xCONCEPTOS("DVIG").Total
			vDiasTotal += xCONCEPTOS("DVAC").Total
			vDiasTotal += xCONCEPTOS("SEPD").Total
			vDiasTotal += xCONCEPTOS("DPEND").Total

			vDiasTotal -= xCONCEPTOS("DAUS").Total

			vDiasTotal += xCONCEPTOS("DIASO").Total

			vDiasTotalAcumulado += xCONCEPTOS_MANUAL("DVIG").AcumuladoMensual
			vDiasTotalAcumulado += xCONCEPTOS_MANUAL("DVAC").AcumuladoMensual
			vDiasTotalAcumulado += xCONCEPTOS_MANUAL("SEPD").AcumuladoMensual
			vDiasTotalAcumulado += xCONCEPTOS_MANUAL("DPEND").AcumuladoMensual

			vDiasTotalAcumulado -= xCONCEPTOS_MANUAL("DAUS").AcumuladoMensual

			vDiasTotalAcumulado += xCONCEPTOS_MANUAL("DIASO").AcumuladoMensual


			' Cap equals the daily base (UMA_Diario when AplicaUma is "SI", otherwise
			' SalarioMinimoDf) times the current days. It is applied only on the non-captured
			' path.
			Dim vTopeComplementoVales = IIf(xCONCEPTOS("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * vDiasTotal

			' Captured Cap1 is prorated as a monthly amount. Category "C" divides by 30 and other
			' categories divide by the days in the month. For example, Cap1 of 600 over 15 days
			' gives 300 for "C" and 290.32 in a 31-day month otherwise.
			If xCONCEPTOS("45A").Capturado = True Then

				If xTRABAJADOR.ClaveCompania.Trim = "001" Or xTRABAJADOR.ClaveCompania.Trim = "004" Then
					If xTRABAJADOR.CategoriaFactor.Trim = "C" Then
						xCONCEPTOS("45A").Total = (xCONCEPTOS("45A").Cap1 / 30) * vDiasTotal
					Else
						xCONCEPTOS("45A").Total = (xCONCEPTOS("45A").Cap1 / vDiasMes) * vDiasTotal
					End If
				End If

				' Company 005 is handled only for branches 005 and 012; other branches keep 0.
				If xTRABAJADOR.ClaveCompania.Trim = "005" And xTRABAJADOR.ClaveSucursal.Trim = "005" Then
					If xTRABAJADOR.CategoriaFactor.Trim = "C" Then
						xCONCEPTOS("45A").Total = (xCONCEPTOS("45A").Cap1 / 30) * vDiasTotal
					Else
						xCONCEPTOS("45A").Total = (xCONCEPTOS("45A").Cap1 / vDiasMes) * vDiasTotal
					End If
				End If

				If xTRABAJADOR.ClaveCompania.Trim = "005" And xTRABAJADOR.ClaveSucursal.Trim = "012" Then
					If xTRABAJADOR.CategoriaFactor.Trim = "C" Then
						xCONCEPTOS("45A").Total = (xCONCEPTOS("45A").Cap1 / 30) * vDiasTotal
					Else
						xCONCEPTOS("45A").Total = (xCONCEPTOS("45A").Cap1 / vDiasMes) * vDiasTotal
					End If
				End If

				If xTRABAJADOR.ClaveCompania.Trim = "002" Or xTRABAJADOR.ClaveCompania.Trim = "003" Then
					If xTRABAJADOR.CategoriaFactor.Trim = "C" Then
						xCONCEPTOS("45A").Total = (xCONCEPTOS("45A").Cap1 / 30) * vDiasTotal
					Else
						xCONCEPTOS("45A").Total = (xCONCEPTOS("45A").Cap1 / vDiasMes) * vDiasTotal
					End If
				End If

				' Company 006 is handled only for category "S", and always by calendar days.
				If xTRABAJADOR.ClaveCompania.Trim = "006" AndAlso xTRABAJADOR.CategoriaFactor.Trim = "S" Then
					xCONCEPTOS("45A").Total = (xCONCEPTOS("45A").Cap1 / vDiasMes) * vDiasTotal
				End If

			Else
				' Without capture, the amount is 10% of the daily salary per day. For example, 200
				' × 15 × 0.1 = 300, which stays below a cap of 100 × 15 = 1500.
				xCONCEPTOS("45A").Total = xTRABAJADOR.SueldoDiario * vDiasTotal * 0.1

				If xCONCEPTOS("45A").Total > vTopeComplementoVales Then
					xCONCEPTOS("45A").Total = vTopeComplementoVales
				End If

			End If

			' All of 45A is taxable. Unlike 45, it is not added to PSGR here.
			xCONCEPTOS("45A").Exento = 0
			xCONCEPTOS("45A").Gravado = xCONCEPTOS("45A").Total - xCONCEPTOS("45A").Exento

		Catch ex As Exception
			MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
		End Try
	End Function
#End Region

#Region "SUBSIDIO POR INCAPACIDAD WorkFlex Completado"

	''' <summary>
	''' Computes concept 46, only when Subsidio_Incap is nonzero. The first nonzero capture wins:
	''' Cap1 days at 40% of the daily salary, Cap2 days at the full daily salary, or Cap3 as a fixed
	''' amount. For example, a salary of 500 with Cap1 of 3 gives 600.
	''' </summary>
	Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
									ByVal mPERIODO As CLS_PERIODO,
									  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
		Try
			xCONCEPTOS = mCONCEPTOS
			Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

			If gPARAMS02.Subsidio_Incap <> 0 Then

				If xCONCEPTOS("46").Cap1 <> 0 Then
					xCONCEPTOS("46").Total = xTRABAJADOR.SueldoDiario * 0.4 * xCONCEPTOS("46").Cap1
				ElseIf xCONCEPTOS("46").Cap2 <> 0 Then
					xCONCEPTOS("46").Total = xTRABAJADOR.SueldoDiario * xCONCEPTOS("46").Cap2
				ElseIf xCONCEPTOS("46").Cap3 <> 0 Then
					xCONCEPTOS("46").Total = xCONCEPTOS("46").Cap3
				End If
				' A value of 1 makes the whole amount taxable and 2 makes it fully exempt. Any
				' other nonzero value sets Total but leaves Exento and Gravado untouched.
				If gPARAMS02.Subsidio_Incap = 1 Then
					xCONCEPTOS("46").Exento = 0.0#
					xCONCEPTOS("46").Gravado = xCONCEPTOS("46").Total
				End If
				If gPARAMS02.Subsidio_Incap = 2 Then
					xCONCEPTOS("46").Exento = xCONCEPTOS("46").Total
					xCONCEPTOS("46").Gravado = 0.0#
				End If

			End If

		Catch ex As Exception
			MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)

		End Try
	End Function

#End Region

#Region "AJUSTE A SUELDOS NETOS"

	''' <summary>
	''' Total takes the first nonzero of Cap1, Cap2 and Cap3. When all three are zero, the previous
	''' Total is kept and still added to PGR1.
	''' </summary>
	Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
									  ByVal mPERIODO As CLS_PERIODO,
									 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim xCONCEPTOS = mCONCEPTOS

			If xCONCEPTOS("50").Cap1 <> 0 Then
				xCONCEPTOS("50").Total = xCONCEPTOS("50").Cap1
			ElseIf xCONCEPTOS("50").Cap2 <> 0 Then
				xCONCEPTOS("50").Total = xCONCEPTOS("50").Cap2
			ElseIf xCONCEPTOS("50").Cap3 <> 0 Then
				xCONCEPTOS("50").Total = xCONCEPTOS("50").Cap3
			End If

			' PGR1 feeds the tax base in d_51_ISPT_, so this routine must run before it. Like
			' PSGR, PGR1 accumulates on each run.
			xCONCEPTOS("PGR1").Total += xCONCEPTOS("50").Total
			xCONCEPTOS("50").Exento = 0.0#
			xCONCEPTOS("50").Gravado = xCONCEPTOS("50").Total - xCONCEPTOS("50").Exento

		Catch ex As Exception
			MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
		End Try
	End Function

#End Region

#Region "REMBOLSO DE INFONAVIT POR INCAPACIDAD"
	''' <summary>
	''' Follows the same capture priority and PGR1 accumulation as concept 50, and is fully taxable.
	''' </summary>
	Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
							   ByVal mPERIODO As CLS_PERIODO,
							  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
							ByVal mSALDOS As CLS_SALDOS_COLLECTION,
							ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			Dim xCONCEPTOS = mCONCEPTOS

			If xCONCEPTOS("56B").Cap1 <> 0 Then
				xCONCEPTOS("56B").Total = xCONCEPTOS("56B").Cap1
			ElseIf xCONCEPTOS("56B").Cap2 <> 0 Then
				xCONCEPTOS("56B").Total = xCONCEPTOS("56B").Cap2
			ElseIf xCONCEPTOS("56B").Cap3 <> 0 Then
				xCONCEPTOS("56B").Total = xCONCEPTOS("56B").Cap3
			End If

			xCONCEPTOS("PGR1").Total += xCONCEPTOS("56B").Total
			xCONCEPTOS("56B").Exento = 0
			xCONCEPTOS("56B").Gravado = xCONCEPTOS("56B").Total - xCONCEPTOS("56B").Exento


		Catch ex As Exception
			MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
		End Try
	End Function
#End Region

#Region "AJUSTES WorkFlex Completado"

	''' <summary>
	''' When 890Z is captured, Cap1 becomes its Total. Otherwise Total is left as is, and no exempt
	''' or taxable split is set.
	''' </summary>
	Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
							 ByVal mPERIODO As CLS_PERIODO,
							 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim xCONCEPTOS = mCONCEPTOS

			If xCONCEPTOS("890Z").Capturado Then
				xCONCEPTOS("890Z").Total = xCONCEPTOS("890Z").Cap1
			End If

		Catch ex As Exception
			MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Applies the same capture rule to 590Z.
	''' </summary>
	Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
							ByVal mPERIODO As CLS_PERIODO,
							ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim xCONCEPTOS = mCONCEPTOS

			If xCONCEPTOS("590Z").Capturado Then
				xCONCEPTOS("590Z").Total = xCONCEPTOS("590Z").Cap1
			End If

		Catch ex As Exception
			MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
		End Try
	End Function
#End Region

#Region "REGLAMENTO 86 PTU WorkFlex Completado"

	''' <summary>
	''' Computes 51B from concepts 08A, 31 and 31A when they carry Reglamento 86. Each amount is
	''' given a monthly share, and the extra tax on salary plus that share yields a rate that is
	''' applied to the full amount. A captured 51B skips the calculation.
	''' </summary>
	Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
									ByVal mPERIODO As CLS_PERIODO,
									  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
		Dim vSDBO As Double
		Dim vReglamento, vPagoAdicional As Double
		Dim vBasePagoAdicional As Double
		Dim vPagoTotalIsr As Double
		Dim vSDBODiario As Double
		Dim vSumaAdicional As Double
		Dim vReglamento10 As Double

		Dim vIsrBase113SinSubsidioEmpleo As New CLS_IMPUESTOS
		Dim vIsrAdicional113SubsidioEmpleo As New CLS_IMPUESTOS
		Dim vIsrBase113SubsidioEmpleo As New CLS_IMPUESTOS
		Try

			xCONCEPTOS = mCONCEPTOS
			Dim vDiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

			' Monthly base equals 30 days of salary. Its tax, computed once, is the reference that
			' each concept's extra tax is measured against.
			vSDBO = mTRABAJADOR.SueldoDiario * 30
			vSumaAdicional = 0
			vReglamento10 = 0

			vIsrBase113SinSubsidioEmpleo.CalculoReglamento113SinSubsEmp_(vSDBO)
			If xCONCEPTOS("51B").Capturado Then
				xCONCEPTOS("51B").Total = xCONCEPTOS("51B").Cap1
			Else
				If xCONCEPTOS("08A").Reglamento = 86 Then
					vReglamento = xCONCEPTOS("08A").Total
					' Monthly share of the amount. For example, 3650 / 365 × 30.4 = 304; if the
					' tax rises by 60.8, the rate is 0.2 and the contribution is 730.
					vPagoAdicional = (vReglamento / 365) * 30.4
					vBasePagoAdicional = vSDBO + vPagoAdicional
					vIsrAdicional113SubsidioEmpleo.CalculoReglamento113SinSubsEmp_(vBasePagoAdicional)
					' The same CLS_IMPUESTOS instance is reused for each concept and recalculated
					' before its ISPT is read.
					vPagoTotalIsr = vIsrAdicional113SubsidioEmpleo.ISPT - vIsrBase113SinSubsidioEmpleo.ISPT
					' Guards the division when the amount, and so its share, is zero.
					If vPagoAdicional <> 0 Then
						vSDBODiario = vPagoTotalIsr / vPagoAdicional
						vReglamento10 = vReglamento * vSDBODiario
					Else
						vReglamento10 = 0
					End If
				Else
					vReglamento10 = 0
				End If

				If xCONCEPTOS("31").Reglamento = 86 Then
					' For 31, only the part above EX31 is used.
					vReglamento = xCONCEPTOS("31").Total - xCONCEPTOS("EX31").Total
					vPagoAdicional = (vReglamento / 365) * 30.4
					vBasePagoAdicional = vSDBO + vPagoAdicional
					vIsrAdicional113SubsidioEmpleo.CalculoReglamento113SinSubsEmp_(vBasePagoAdicional)
					vPagoTotalIsr = vIsrAdicional113SubsidioEmpleo.ISPT - vIsrBase113SinSubsidioEmpleo.ISPT
					If vPagoAdicional <> 0 Then
						vSDBODiario = vPagoTotalIsr / vPagoAdicional
						vSumaAdicional += vReglamento * vSDBODiario
					Else
						vSumaAdicional += 0
					End If
				Else
					vSumaAdicional += 0

				End If
				If xCONCEPTOS("31A").Reglamento = 86 Then
					vReglamento = xCONCEPTOS("31A").Total
					vPagoAdicional = (vReglamento / 365) * 30.4
					vBasePagoAdicional = vSDBO + vPagoAdicional
					vIsrAdicional113SubsidioEmpleo.CalculoReglamento113SinSubsEmp_(vBasePagoAdicional)
					vPagoTotalIsr = vIsrAdicional113SubsidioEmpleo.ISPT - vIsrBase113SinSubsidioEmpleo.ISPT
					If vPagoAdicional <> 0 Then
						vSDBODiario = vPagoTotalIsr / vPagoAdicional
						vSumaAdicional += vReglamento * vSDBODiario
					Else
						vSumaAdicional += 0
					End If
				Else
					vSumaAdicional += 0

				End If
				' The 08A result and the sums for 31 and 31A are combined, and a negative result
				' is floored at 0.
				xCONCEPTOS("51B").Total = vSumaAdicional + vReglamento10
				If xCONCEPTOS("51B").Total < 0 Then
					xCONCEPTOS("51B").Total = 0
				End If

			End If

		Catch ex As Exception
			MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
		End Try
	End Function

#End Region

#Region "IMPUESTO ISPT "

	''' <summary>
	''' Delegates entirely to CalculaISRNominaSegunTabla. Overridable lets a derived class replace
	''' it.
	''' </summary>
	Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc,
							   ByVal mPERIODO As CLS_PERIODO,
							  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
		Catch ex As Exception
			MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
		End Try
	End Function
#End Region

	''' <summary>
	''' Computes tax IMP1 from the table and credit CRED, then nets them into 51 (payable) or 51A
	''' (negative). At month end it uses actual accumulated income. In other periods it projects
	''' income to DiasProyecta days and scales the tax back to the period.
	''' </summary>
	Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
							 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
		Dim xTRABAJADOR As CLS_TRABAJADORc
		Try
			xTRABAJADOR = mTRABAJADOR
			Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim xPERIODO = mPERIODO
			Dim xCONCEPTOS_MANUAL As CLS_COLLECTION_CONCEPTOS = mANUALES

			Dim vLimiteInferior, vTasaExcedente, vCuotaFija, vCreditoIsr As Double
			Dim vImp1 As Double
			Dim vBasePeriodoAcumulado, vBasePeriodoTotal, vBasePeriodoTotalFinal As Double

			Dim vIsrTotal As Double
			Dim vDiasPeriodo As Double = gPARAMS02.DiasProyecta

			' Counts DIASC days but not DIASO.
			vBasePeriodoTotal += xCONCEPTOS("DVIG").Total
			vBasePeriodoTotal += xCONCEPTOS("SEPD").Total
			vBasePeriodoTotal += xCONCEPTOS("DPEND").Total
			vBasePeriodoTotal += xCONCEPTOS("DVAC").Total
			vBasePeriodoTotal += xCONCEPTOS("DIASC").Total

			vBasePeriodoTotal -= xCONCEPTOS("DAUS").Total

			vBasePeriodoTotalFinal += xCONCEPTOS_MANUAL("DVIG").AcumuladoMensual
			vBasePeriodoTotalFinal += xCONCEPTOS_MANUAL("SEPD").AcumuladoMensual
			vBasePeriodoTotalFinal += xCONCEPTOS_MANUAL("DPEND").AcumuladoMensual
			vBasePeriodoTotalFinal += xCONCEPTOS_MANUAL("DVAC").AcumuladoMensual
			vBasePeriodoTotalFinal += xCONCEPTOS_MANUAL("DIASC").AcumuladoMensual

			vBasePeriodoTotalFinal -= xCONCEPTOS_MANUAL("DAUS").AcumuladoMensual

			' When PGR1 + PSGR is not positive, IMP1, SUBS and CRED are zeroed.
			If xCONCEPTOS("PGR1").Total + xCONCEPTOS("PSGR").Total > 0 Then
				If xPERIODO.IsMesFin Then
					vBasePeriodoAcumulado = IIf(vBasePeriodoTotal > 0, xCONCEPTOS_MANUAL("PGR1").AcumuladoMensual + xCONCEPTOS("PGR1").Total + xCONCEPTOS_MANUAL("PSGR").AcumuladoMensual + xCONCEPTOS("PSGR").Total, 0)
				Else
					' Projection example: 5000 of income over 15 days with DiasProyecta 30.4 gives
					' 10133.33. Zero days give a base of 0.
					vBasePeriodoAcumulado = IIf(vBasePeriodoTotal > 0, ((xCONCEPTOS_MANUAL("PGR1").AcumuladoMensual + xCONCEPTOS("PGR1").Total + xCONCEPTOS_MANUAL("PSGR").AcumuladoMensual + xCONCEPTOS("PSGR").Total) / vBasePeriodoTotal) * vDiasPeriodo, 0)
				End If
				' A captured PGR1 replaces both the total and the base, bypassing projection.
				If xCONCEPTOS("PGR1").Cap1 <> 0 Then
					xCONCEPTOS("PGR1").Total = xCONCEPTOS("PGR1").Cap1
					vBasePeriodoAcumulado = xCONCEPTOS("PGR1").Total
				ElseIf xCONCEPTOS("PGR1").Cap2 <> 0 Then
					xCONCEPTOS("PGR1").Total = xCONCEPTOS("PGR1").Cap2
					vBasePeriodoAcumulado = xCONCEPTOS("PGR1").Total
				ElseIf xCONCEPTOS("PGR1").Cap3 <> 0 Then
					xCONCEPTOS("PGR1").Total = xCONCEPTOS("PGR1").Cap3
					vBasePeriodoAcumulado = xCONCEPTOS("PGR1").Total
				End If

				'#IF_MENSUAL
				Dim TablaIsr = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(vBasePeriodoAcumulado)
				CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(vBasePeriodoAcumulado)
				Dim TablaCredito = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(vBasePeriodoAcumulado)

				vLimiteInferior = TablaIsr.LimiteInferior
				vCuotaFija = TablaIsr.CuotaFija
				vTasaExcedente = TablaIsr.Excedente / 100

				' Tax = (base − lower limit) × rate + fixed fee. For example, (10000 − 8000) ×
				' 0.10 + 500 = 700.
				vImp1 = ((vBasePeriodoAcumulado - vLimiteInferior) * vTasaExcedente) + vCuotaFija

				' At month end, tax already accumulated is subtracted. Otherwise projected tax is
				' scaled to actual days, for example 700 / 30.4 × 15 = 345.39.
				If xPERIODO.IsMesFin Then
					vImp1 -= xCONCEPTOS_MANUAL("IMP1").AcumuladoMensual
				Else
					vImp1 = (vImp1 / vDiasPeriodo) * vBasePeriodoTotal
				End If

				xCONCEPTOS("IMP1").Total = vImp1
				If xCONCEPTOS("IMP1").Capturado Then
					xCONCEPTOS("IMP1").Total = xCONCEPTOS("IMP1").Cap1
				End If

				xCONCEPTOS("SUBS").Total = 0.0#

				vCreditoIsr = TablaCredito.CuotaFija

				' At month end the credit nets out the accumulated CRED and is then prorated by
				' the period's Dias instead of DiasProyecta.
				If xPERIODO.IsMesFin Then
					vCreditoIsr -= xCONCEPTOS_MANUAL("CRED").AcumuladoMensual
					vCreditoIsr = (vCreditoIsr / xPERIODO.Dias) * vBasePeriodoTotal
				Else
					vCreditoIsr = (vCreditoIsr / vDiasPeriodo) * vBasePeriodoTotal
				End If
				'#IF_MENSUAL_END
				xCONCEPTOS("CRED").Total = vCreditoIsr
				If xCONCEPTOS("CRED").Capturado Then
					xCONCEPTOS("CRED").Total = xCONCEPTOS("CRED").Cap1
				End If

			Else
				xCONCEPTOS("IMP1").Total = 0.0#
				xCONCEPTOS("SUBS").Total = 0.0#
				xCONCEPTOS("CRED").Total = 0.0#
			End If

			' A positive net goes to 51 and a negative net goes to 51A with its sign. A net of
			' exactly zero leaves both untouched.
			vIsrTotal = xCONCEPTOS("IMP1").Total - xCONCEPTOS("CRED").Total

			If vIsrTotal > 0 Then
				xCONCEPTOS("51").Total = vIsrTotal
				xCONCEPTOS("51A").Total = 0
			ElseIf vIsrTotal < 0 Then
				xCONCEPTOS("51").Total = 0
				xCONCEPTOS("51A").Total = vIsrTotal
			End If

			If xPERIODO.IsMesFin = True And xCONCEPTOS("PERC").Total > 0 Then
				Dim vDiasTotal = DateTime.DaysInMonth(Year(xPERIODO.FechaInicial), Month(xPERIODO.FechaInicial))
				Dim vBasePeriodoTotal2 As Double = 0

				vBasePeriodoTotal2 += xCONCEPTOS("DVIG").Total
				vBasePeriodoTotal2 += xCONCEPTOS("SEPD").Total
				vBasePeriodoTotal2 += xCONCEPTOS("DPEND").Total
				vBasePeriodoTotal2 += xCONCEPTOS("DVAC").Total

				' DINCAP is taken as an absolute value, so its stored sign does not change the
				' subtraction.
				vBasePeriodoTotal2 -= xCONCEPTOS("DAUS").Total + IIf(xCONCEPTOS("DINCAP").Total < 0, xCONCEPTOS("DINCAP").Total * -1, xCONCEPTOS("DINCAP").Total)

				vBasePeriodoTotal2 += xCONCEPTOS_MANUAL("DVIG").AcumuladoMensual
				vBasePeriodoTotal2 += xCONCEPTOS_MANUAL("SEPD").AcumuladoMensual
				vBasePeriodoTotal2 += xCONCEPTOS_MANUAL("DPEND").AcumuladoMensual
				vBasePeriodoTotal2 += xCONCEPTOS_MANUAL("DVAC").AcumuladoMensual

				vBasePeriodoTotal2 -= xCONCEPTOS_MANUAL("DAUS").AcumuladoMensual + IIf(xCONCEPTOS_MANUAL("DINCAP").AcumuladoMensual < 0, xCONCEPTOS_MANUAL("DINCAP").AcumuladoMensual * -1, xCONCEPTOS_MANUAL("DINCAP").AcumuladoMensual)
				' When refunds apply, 800 gets the positive of IMP1 and 51A gets the credit
				' prorated by days, negated. For example, CRED of 300 in a 31-day month with 20
				' days gives −193.55.
				If xTRABAJADOR.Aplica_Dev_ISR = True And xCONCEPTOS("IMP1").Total < 0 Then
					xCONCEPTOS("800").Total = xCONCEPTOS("IMP1").Total * -1
					xCONCEPTOS("51").Total = 0
					xCONCEPTOS("51A").Total = ((xCONCEPTOS("CRED").Total / vDiasTotal) * vBasePeriodoTotal2) * -1
					If xCONCEPTOS("PERC").Total <= 0 Then
						xCONCEPTOS("IMP1").Total = 0
						xCONCEPTOS("CRED").Total = 0
						xCONCEPTOS("800").Total = 0
					End If
				ElseIf xTRABAJADOR.Aplica_Dev_ISR = False And xCONCEPTOS("IMP1").Total < 0 Then
					xCONCEPTOS("IMP1").Total = 0
					xCONCEPTOS("CRED").Total = 0
					xCONCEPTOS("51").Total = 0
					xCONCEPTOS("51A").Total = 0
				End If
			End If


			' Captures are applied last. Because 51A is checked after 51, when both are captured
			' 51A wins and 51 is set to 0.
			If xCONCEPTOS("51").Capturado = True Then
				xCONCEPTOS("51").Total = xCONCEPTOS("51").Cap1
				xCONCEPTOS("51A").Total = 0
			End If
			If xCONCEPTOS("51A").Capturado = True Then
				xCONCEPTOS("51").Total = 0
				xCONCEPTOS("51A").Total = xCONCEPTOS("51A").Cap1
			End If

		Catch ex As Exception
			MessageBox.Show("d_51_ISR_ (" & xTRABAJADOR.Clave.Trim & "): " & ex.Message)
		End Try
	End Function

End Class
