' Calculates a run of payroll concepts: a Sunday premium, vacation pay, proportional vacation
' days, the vacation premium with its variants, a prior-year vacation premium, a productivity
' bonus, a gratuity and a discount. Each routine reads captured inputs (Cap1–Cap3, Capturado) from
' the shared concept collection and writes Total, Exento and Gravado back into it, using rates and
' ceilings from gPARAMS02. Some routines also add to the PGR1 and EXEN accumulators. Call order
' matters: p_21 and its variants read the Total and Cap1 of concepts 20 and 20A.
' p_20A_VacacionesProporcionNom also sets concept 21 as captured. The functions return no value,
' and on an exception each shows a message box and keeps whatever it had already written.
Option Strict Off

Imports System.Windows.Forms

Partial Public Class CLS_TORMEVIO
	Implements I_FORMULARIO


#Region "CONCEPTOS"

	''' <summary>
	''' Pays Cap2 days first; otherwise pays Cap1 days unless an exclusion rule applies. Total is
	''' days × SueldoDiario × PrimaDominical. The exempt part is capped at one daily UMA or minimum
	''' wage per day, and EX19 mirrors Exento.
	''' </summary>
	Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
										  ByVal mPERIODO As CLS_PERIODO,
										  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mTRABAJADOR

				With mCONCEPTOS
					' Nothing is computed when Capturado is True but Cap1 and Cap2 are both zero,
					' because neither inner branch runs.
					If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
						Dim mSalario As Double
						' Cap2 takes priority, so when it is set the exclusion checks on the Cap1
						' path are skipped entirely.
						If .Item("19").Cap2 <> 0 Then
							'CAP2 (DOMINGOS REALMENTE TRABAJADOS)
							.Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
							mSalario = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
							' Example: Cap2 = 2, SueldoDiario = 300, PrimaDominical = 0.25 gives
							' Total 150. With mSalario 50 the ceiling is 100, so Exento is 100 and
							' Gravado 50. With mSalario 100 the ceiling is 200, so all 150 is
							' exempt.
							If .Item("19").Total > (mSalario * .Item("19").Cap2) Then
								.Item("EX19").Total = (mSalario * .Item("19").Cap2)
								.Item("19").Exento = (mSalario * .Item("19").Cap2)
								.Item("19").Gravado = .Item("19").Total - .Item("19").Exento
							Else
								.Item("EX19").Total = .Item("19").Total
								.Item("19").Exento = .Item("19").Total
								.Item("19").Gravado = .Item("19").Total - .Item("19").Exento
							End If
						Else
							'CAP1 (DOMINGOS DESCANSADOS)
							If .Item("19").Cap1 <> 0 Then
								' The code is wrapped in commas before searching, so it only
								' matches an entry with a comma on both sides within the parameter
								' list. Exiting here leaves Total, Exento and EX19 untouched and
								' clears Capturado.
								If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
									.Item("19").Capturado = False
									Exit Function
								End If
								If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
									.Item("19").Capturado = False
									Exit Function
								End If
								If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
									.Item("19").Capturado = False
									Exit Function
								End If
								' A worker whose rest day is Sunday gets no premium on the Cap1
								' path.
								If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
									.Item("19").Capturado = False
									Exit Function
								End If
								' Uses the same formula and exemption split as the Cap2 branch,
								' with Cap1 as the day count.
								.Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
								mSalario = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
								If .Item("19").Total > (mSalario * .Item("19").Cap1) Then
									.Item("EX19").Total = (mSalario * .Item("19").Cap1)
									.Item("19").Exento = (mSalario * .Item("19").Cap1)
									.Item("19").Gravado = .Item("19").Total - .Item("19").Exento
								Else
									.Item("EX19").Total = .Item("19").Total
									.Item("19").Exento = .Item("19").Total
									.Item("19").Gravado = .Item("19").Total - .Item("19").Exento
								End If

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
	''' Vacation pay is fully taxable. A captured Cap1 is a day count paid at SueldoDiario, and it
	''' is copied to DVAC.Cap1. A captured value with Cap1 = 0 makes Cap2 the amount itself.
	''' Uncaptured vacation pays the DVAC days.
	''' </summary>
	Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
									 ByVal mPERIODO As CLS_PERIODO,
									 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mTRABAJADOR
				With mCONCEPTOS
					'----------------------------------------------------------
					'Si viene capturado hay que tomarlo en cuenta
					'----------------------------------------------------------
					If .Item("20").Capturado = True Then
						' Copying the days into DVAC.Cap1 keeps the day concept in step with the
						' captured day count.
						If .Item("20").Cap1 <> 0 Then
							.Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
							.Item("DVAC").Cap1 = .Item("20").Cap1
						Else
							.Item("20").Total = .Item("20").Cap2
						End If
					Else
						'-------------------------------------------------------------------
						'Obligatorios
						'-------------------------------------------------------------------
						If .Item("DVAC").Total > 0 Then
							' When DVAC.Total is zero or negative, Total keeps whatever value it
							' already held.
							.Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
							.Item("20").Cap1 = .Item("DVAC").Total
						End If
					End If

					' PGR1 accumulates, so a second call without resetting it adds this amount
					' again.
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
	''' Turns the table's vacation days into a per-day rate (days / 365) and applies it to the days
	''' in this payroll (DNOM + DPEND + an extra day). The result sets concept 21's Cap1 and 20A's
	''' Total. It must run before p_21_PRIMA_VACACIONAL_ so that concept 21 takes its captured
	''' branch.
	''' </summary>
	Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc,
												  ByVal mPERIODO As CLS_PERIODO,
												  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS

				Dim mTRABAJADOR_L As CLS_TRABAJADORc = mTRABAJADOR
				Dim mPERIODO_L As CLS_PERIODO = mPERIODO

				' Day count of the month that contains the period's FechaInicial. A count of 31 is
				' one condition for the extra day.
				Dim lv_Nd As Integer = DateTime.DaysInMonth(Year(mPERIODO_L.FechaInicial), Month(mPERIODO_L.FechaInicial))
				Dim lv_DVD As Integer = 0

				'Dia de vacaciones para catorcenas de 31 dias
				If lv_Nd = 31 And Mid(mPERIODO_L.Categoria, 1, 1) = "Q" And mPERIODO_L.IsMesFin _
					And Mid(mTRABAJADOR_L.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
					' The extra day needs all of the following: a 31-day month, a "Q" category,
					' the closing period of the month, a worker type starting with "C", and
					' PagoConfianza enabled.
					lv_DVD = 1
				End If

				' Completed years of service, plus 1. A hire on 15/12/2020 with a period ending
				' 10/01/2021 gives 0 completed years, so seniority is 1.
				Dim lv_Antig As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

				Dim lv_Dt() As DataRow
				Dim lv_Pin As Double
				Dim lv_dvac As Integer

				' Single quotes in the worker type are doubled so the DataTable filter expression
				' stays valid. The lookup matches on worker type and seniority year.
				lv_Dt = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & lv_Antig & "'")
				lv_Pin = 0

				If lv_Dt.Length > 0 Then
					lv_dvac = lv_Dt(0).Item("dias_vacaciones")
					lv_Pin = lv_Dt(0).Item("porcentaje_prima")
					' lv_Pin ends as days per calendar day. Example: 12 vacation days gives 12 /
					' 365 ≈ 0.0329. When no row matches, lv_Pin stays 0 and both 21.Cap1 and
					' 20A.Total become 0.
					lv_Pin = lv_dvac / 365
				End If

				'Se toma un porcentaje de la prima vacacional del sistema

				.Item("21").Cap1 = lv_Pin * (.Item("DNOM").Total + .Item("DPEND").Total + lv_DVD)
				' Marking 21 as captured makes p_21_PRIMA_VACACIONAL_ use its captured branch,
				' with Cap1 set to the proportional days.
				.Item("21").Capturado = True

				' Cap1 of 20A holds the per-day rate, not a day count.
				' p_21_PRIMA_VACACIONAL_PROPORCIONAL_ adds it to 20.Cap1.
				.Item("20A").Cap1 = lv_Pin
				' Example: rate 0.0329, DNOM 15, DPEND 0 and the extra day 1 give 16 × 0.0329 ≈
				' 0.526 days. At SueldoDiario 300 that is about 157.9, all of it taxable.
				.Item("20A").Total = lv_Pin * (.Item("DNOM").Total + .Item("DPEND").Total + lv_DVD) * mTRABAJADOR.SueldoDiario
				.Item("20A").Exento = 0
				.Item("20A").Gravado = .Item("20A").Total
			End With
		Catch ex As Exception
			MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' A captured premium is computed here. Otherwise the work goes to the proportional,
	''' anniversary or captured variant according to TipoPrimaVacacional, and any other value
	''' computes nothing. The exempt ceiling is 15 daily UMA or 15 daily minimum wages, depending on
	''' Exento_UMA.
	''' </summary>
	Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
										   ByVal mPERIODO As CLS_PERIODO,
										   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
										   ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				Dim mTRABAJADOR_L As CLS_TRABAJADORc = mTRABAJADOR
				Dim mPERIODO_L As CLS_PERIODO = mPERIODO
				Dim mCONCEPTOSANUALES_L As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

				Dim lv_Base As Double
				'Base para el calculo de la prima vacacional(viene en multiplos de salarios mínimos)
				lv_Base = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
				'-------------------------------------------------------------------------------------------------------------------------------
				'Capturado
				'*******************************************************************************************************************************
				If .Item("21").Capturado = True Then
					'CAP1, dias x sueldo x % de prima
					'CAP2, viene importe
					If .Item("21").Cap1 <> 0 Then
						' Cap1 is a day count and f_pvaca is a percentage (0–100). Example: 0.526
						' days × 300 × 25 / 100 ≈ 39.5.
						.Item("21").Total = .Item("21").Cap1 * mTRABAJADOR_L.SueldoDiario * (mTRABAJADOR_L.f_pvaca / 100)
					ElseIf .Item("21").Cap2 <> 0 Then
						.Item("21").Total = .Item("21").Cap2
					Else
						.Item("21").Total = 0
					End If
					' EX21 is reset so a zero total leaves no exempt amount from an earlier call.
					' This branch does not add EX21 to EXEN; only the three variants do that.
					.Item("EX21").Total = 0
					'05-Dic-2009 Sentencia para corregir problema cuando se capturan importes de 0.00
					If .Item("21").Total <> 0 Then
						' Example: with a ceiling of 1500, a Total of 1200 is fully exempt and
						' Gravado is 0.
						If lv_Base > .Item("21").Total Then
							.Item("EX21").Total = .Item("21").Total
							.Item("PGR1").Total += (.Item("21").Total - lv_Base)
							.Item("21").Exento = .Item("21").Total
							.Item("21").Gravado = .Item("21").Total - .Item("21").Exento
						Else
							' Example: with a ceiling of 1500, a Total of 2000 gives Exento 1500
							' and Gravado 500.
							.Item("EX21").Total = lv_Base
							.Item("21").Exento = lv_Base
							.Item("21").Gravado = .Item("21").Total - .Item("21").Exento
						End If
					End If
				Else
					'------------------------------------------------------------------------------------------------------------------
					'Prima vacacional Proporcional
					'******************************************************************************************************************
					If gPARAMS02.TipoPrimaVacacional = "P" Then
						' The variants only run when Capturado is False, so inside them the
						' captured branches do not apply on this path.
						p_21_PRIMA_VACACIONAL_PROPORCIONAL_(
										mTRABAJADOR_L,
										mPERIODO_L,
										mCONCEPTOS,
										mCONCEPTOSANUALES_L
										)
						'------------------------------------------------------------------------------------------------------------------
						'Prima vacacional Aniversario
						'******************************************************************************************************************
					ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
						p_21_PRIMA_VACACIONAL_ANIVERSARIO_(
										mTRABAJADOR_L,
										mPERIODO_L,
										mCONCEPTOS,
										mCONCEPTOSANUALES_L
										)
					ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
						' When Capturado is False, this variant leaves 21.Total as it was and only
						' recomputes the exempt split.
						p_21_PRIMA_VACACIONAL_CAPTURADA_(
										mTRABAJADOR_L,
										mPERIODO_L,
										mCONCEPTOS,
										mCONCEPTOSANUALES_L
										)

					End If
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Computes the premium as a percentage of concepts 20 and 20A, or from captured inputs. It
	''' then splits it against the 15-day ceiling; when annual concepts are given, only the part of
	''' the ceiling not yet used this year counts. EX21 is added to EXEN.
	''' </summary>
	Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
																 ByVal mPERIODO As CLS_PERIODO,
																 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
																 ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS

				Dim mTRABAJADOR_L As CLS_TRABAJADORc = mTRABAJADOR
				Dim mPERIODO_L As CLS_PERIODO = mPERIODO
				Dim mCONCEPTOSANUALES_L As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
				Dim mConceptoAnual As CLS_CONCEPTO
				Dim mBaseExenta As Double
				Dim mBase As Double

				'----------------------------------------------------------
				'Si se tiene capturado
				'----------------------------------------------------------
				mBase = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
				' Captured inputs are tried in order Cap1 (days), Cap2 (amount), Cap3 (percentage
				' of the 20 plus 20A totals), with the first nonzero one winning.
				If .Item("21").Capturado = True Then
					If .Item("21").Cap1 <> 0 Then
						'CAP1, dias x sueldo x % de prima
						.Item("21").Total = .Item("21").Cap1 * mTRABAJADOR_L.SueldoDiario * (mTRABAJADOR_L.f_pvaca / 100)
					ElseIf .Item("21").Cap2 <> 0 Then
						'CAP2, viene importe
						.Item("21").Total = .Item("21").Cap2
					' Example: 20 and 20A totaling 3600 with Cap3 = 25 gives 900.
					ElseIf .Item("21").Cap3 <> 0 Then
						.Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
					Else
						.Item("21").Total = 0
					End If
				Else
					'----------------------------------------------------
					'A la antigua , siempre se calculaba de esta forma
					'----------------------------------------------------
					.Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR_L.f_pvaca / 100)
					'----------------------------------------------------
					'Alta estar blindados con el cap1 de la prima vacacional
					'----------------------------------------------------
					.Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
				End If
				'----------------------------------------------------------
				'Si se tienen calculos con ISR Anual
				'----------------------------------------------------------
				If Not mCONCEPTOSANUALES_L Is Nothing Then
					' The annual EX21 concept carries the exempt amount already granted this year
					' in AcumuladoAnual.
					mConceptoAnual = mCONCEPTOSANUALES_L.Item("EX21")
					If mPERIODO_L.IsAnioInicio Then
						mBaseExenta = mBase
					Else
						' When the textual forms of the ceiling and the accumulated amount match,
						' the ceiling counts as fully used. Otherwise the remainder is used.
						' Example: 1500 − 900 = 600 still exempt.
						If mBase.ToString = mConceptoAnual.AcumuladoAnual.ToString Then
							mBaseExenta = 0
						Else
							mBaseExenta = mBase - mConceptoAnual.AcumuladoAnual
						End If
					End If
					' Clamping keeps an over-used ceiling from producing a negative exemption.
					If mBaseExenta < 0 Then mBaseExenta = 0
					' Example: 600 remaining against a Total of 1000 gives Exento 600 and Gravado
					' 400. Against a Total of 400, everything is exempt.
					If mBaseExenta > .Item("21").Total Then
						.Item("EX21").Total = .Item("21").Total
						.Item("21").Exento = .Item("21").Total
						.Item("21").Gravado = .Item("21").Total - .Item("21").Exento
					ElseIf mBaseExenta > 0 Then
						.Item("EX21").Total = mBaseExenta
						.Item("21").Exento = mBaseExenta
						.Item("21").Gravado = .Item("21").Total - .Item("21").Exento
					Else
						.Item("EX21").Total = 0
						.Item("21").Exento = 0
						.Item("21").Gravado = .Item("21").Total - .Item("21").Exento
					End If
				Else
					' A negative Total fails the second test and falls to the Else branch, where
					' Exento is the full ceiling.
					If mBase > .Item("21").Total And .Item("21").Total >= 0 Then
						.Item("EX21").Total = .Item("21").Total
						.Item("PGR1").Total += (.Item("21").Total - mBase)
						.Item("21").Exento = .Item("21").Total
						.Item("21").Gravado = .Item("21").Total - .Item("21").Exento
					Else
						.Item("EX21").Total = mBase
						.Item("21").Exento = mBase
						.Item("21").Gravado = .Item("21").Total - .Item("21").Exento
					End If
				End If
				' Every branch above assigns EX21, so this adds the amount from this call.
				.Item("EXEN").Total += .Item("EX21").Total
			End With
		Catch ex As Exception
			MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Pays the premium only when the worker's hire anniversary in the fiscal year falls inside the
	''' active date range. Workers matching company "003" with CategoriaFactor "S" are handled by
	''' the proportional routine instead. The frequency parameter picks the range: the payroll
	''' period, or the month when in its first or last period.
	''' </summary>
	Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
													   ByVal mPERIODO As CLS_PERIODO,
													   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
													   ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
		Try

			Dim mAntiguedad As Integer = 0
			Dim mAniversario As Integer = 0

			With mCONCEPTOS
				Dim mTRABAJADOR_L As CLS_TRABAJADORc = mTRABAJADOR
				Dim mPERIODO_L As CLS_PERIODO = mPERIODO
				Dim mCONCEPTOSANUALES_L As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
				Dim mConceptoAnual As CLS_CONCEPTO

				' This check comes before any date logic, so these workers never use the
				' anniversary rule.
				If mTRABAJADOR_L.ClaveCompania.Trim = "003" And mTRABAJADOR_L.CategoriaFactor = "S" Then
					p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR_L, mPERIODO_L, mCONCEPTOS, mCONCEPTOSANUALES_L)
					Exit Function
				End If

				Dim mFechaCorrespondencia As String
				Dim mFechaIngresoCalculo As Date
				Dim mBase As Double = IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
				Dim mBaseExenta As Double

				Dim mFechaInicial As Date
				Dim mFechaFinal As Date
				Dim mRangoFechas As Boolean = False

				' A default (midnight, no date) FechaIngreso falls back to FechaAlta.
				mFechaIngresoCalculo = IIf(mTRABAJADOR_L.FechaIngreso = #12:00:00 AM#, mTRABAJADOR_L.FechaAlta, mTRABAJADOR_L.FechaIngreso)
				' A 29 February hire moves to the 28th in a non-leap period, so the anniversary
				' string below forms a real date.
				If mPERIODO_L.IsBisiesto = False And mFechaIngresoCalculo.Day.ToString = "29" And mFechaIngresoCalculo.Month.ToString = "2" Then
					mFechaIngresoCalculo = mFechaIngresoCalculo.AddDays(-1)
				End If

				' The anniversary date is built day-first and later read by CDate using the
				' current culture. The day-first order therefore relies on a day/month date
				' format.
				mFechaCorrespondencia = mFechaIngresoCalculo.Day.ToString & "/" & mFechaIngresoCalculo.Month.ToString & "/" & mPERIODO_L.Ejercicio.ToString.Trim

				'******************************************************************************************************
				'PERIODO AL PAGO
				'******************************************************************************************************
				If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
					' "PA" makes every payroll period an eligible range.
					mFechaInicial = mPERIODO_L.FechaInicial
					mFechaFinal = mPERIODO_L.FechaFinal
					mRangoFechas = True
				End If
				'******************************************************************************************************
				'INICIO / FIN DE MES
				'******************************************************************************************************
				If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
					'-------------------------------------------------------------------
					'Establecer fechas de inicio y fin del mes
					'-------------------------------------------------------------------
					mFechaInicial = "1/" & mPERIODO_L.MesAcumula & "/" & mPERIODO_L.Ejercicio
					' The month range runs from day 1 to Dias_Mes of MesAcumula. Because Option
					' Strict is off, the strings are converted to dates implicitly.
					mFechaFinal = mPERIODO_L.Dias_Mes & "/" & mPERIODO_L.MesAcumula & "/" & mPERIODO_L.Ejercicio

					'-------------------------------------------------------------------
					'Para inicio de mes, la condición de paga se tendra que 
					'cumplir si es que el periodo es inicial
					'-------------------------------------------------------------------
					If mPERIODO_L.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
						mRangoFechas = True
					End If
					'-------------------------------------------------------------------
					'Para fin de mes, la condición de paga se tendra que 
					'cumplir si es que el periodo es final
					'-------------------------------------------------------------------
					If mPERIODO_L.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
						mRangoFechas = True
					End If
				End If

				' f_vaca is used as the day count and f_pvaca as the premium percentage.
				mAntiguedad = mTRABAJADOR_L.f_vaca
				mAniversario = mTRABAJADOR_L.f_pvaca

				' The hire date must be strictly before the range start, so a worker hired inside
				' the current range is not paid. Example: hire 10/3/2018 with a range of
				' 1/3/2024–15/3/2024 puts the anniversary 10/3/2024 inside the range.
				If mRangoFechas = True And mFechaIngresoCalculo < mFechaInicial And mFechaInicial <= CDate(mFechaCorrespondencia) And mFechaFinal >= CDate(mFechaCorrespondencia) Then

					'mAntiguedad, dias aniversario, % prima de vacaciones
					.Item("21").Total = mAntiguedad * mTRABAJADOR_L.SueldoDiario * (mAniversario / 100)
					' Example: 12 days × 300 × 25 / 100 = 900. Cap1 records the 12 days.
					.Item("21").Cap1 = mAntiguedad
					If Not mCONCEPTOSANUALES_L Is Nothing Then
						mConceptoAnual = mCONCEPTOSANUALES_L.Item("EX21")
						If mPERIODO_L.IsAnioInicio Then
							mBaseExenta = mBase
						Else
							' The annual split matches the proportional routine. After the clamp
							' the three branches cover every non-negative remainder.
							If mBase.ToString.Trim = mConceptoAnual.AcumuladoAnual.ToString.Trim Then
								mBaseExenta = 0
							Else
								mBaseExenta = mBase - mConceptoAnual.AcumuladoAnual
							End If
						End If

						If mBaseExenta < 0 Then mBaseExenta = 0
						If mBaseExenta > .Item("21").Total Then
							.Item("EX21").Total = .Item("21").Total
							.Item("21").Exento = .Item("21").Total
							.Item("21").Gravado = .Item("21").Total - .Item("21").Exento
						ElseIf mBaseExenta > 0 Then
							.Item("EX21").Total = mBaseExenta
							.Item("21").Exento = mBaseExenta
							.Item("21").Gravado = .Item("21").Total - .Item("21").Exento
						ElseIf mBaseExenta = 0 Then
							.Item("EX21").Total = 0
							.Item("21").Exento = 0
							.Item("21").Gravado = .Item("21").Total - .Item("21").Exento
						End If
					Else
						If mBase > .Item("21").Total And .Item("21").Total >= 0 Then
							.Item("EX21").Total = .Item("21").Total
							.Item("PGR1").Total += (.Item("21").Total - mBase)
							.Item("21").Exento = .Item("21").Total
							.Item("21").Gravado = .Item("21").Total - .Item("21").Exento
						Else
							.Item("EX21").Total = mBase
							.Item("21").Exento = mBase
							.Item("21").Gravado = .Item("21").Total - .Item("21").Exento
						End If
					End If
				End If
				' This runs even when no anniversary falls in range, adding whatever EX21 already
				' holds.
				.Item("EXEN").Total += .Item("EX21").Total
			End With
		Catch ex As Exception
			MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Uses captured days or amount, then applies the same exemption split as the other variants
	''' and adds EX21 to EXEN. When Capturado is False, 21.Total keeps its prior value.
	''' </summary>
	Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
													 ByVal mPERIODO As CLS_PERIODO,
													 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
													 ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				Dim mTRABAJADOR_L As CLS_TRABAJADORc = mTRABAJADOR
				Dim mPERIODO_L As CLS_PERIODO = mPERIODO
				Dim mCONCEPTOSANUALES_L As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
				Dim mConceptoAnual As CLS_CONCEPTO

				Dim mBase As Double = IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
				Dim mBaseExenta As Double
				'----------------------------------------------------------
				'Si se tiene capturado
				'----------------------------------------------------------
				If .Item("21").Capturado = True Then
					If .Item("21").Cap1 <> 0 Then
						'CAP1, dias x sueldo x % de prima (cap2) viene en porcentaje cap2(0-100)
						.Item("21").Cap2 = mTRABAJADOR_L.f_pvaca
						' Cap2 is overwritten with f_pvaca, so a captured Cap2 percentage is never
						' used on this path.
						.Item("21").Total = .Item("21").Cap1 * mTRABAJADOR_L.SueldoDiario * (.Item("21").Cap2 / 100)
					Else
						'CAP3, viene importe
						.Item("21").Total = .Item("21").Cap3
					End If
				End If

				'----------------------------------------------------------
				'Si se tienen calculos con ISR Anual
				'----------------------------------------------------------
				If Not mCONCEPTOSANUALES_L Is Nothing Then
					mConceptoAnual = mCONCEPTOSANUALES_L.Item("EX21")
					If mPERIODO_L.IsAnioInicio Then
						mBaseExenta = mBase
					Else
						' Unlike the other variants, there is no textual equality test here; the
						' remainder is always ceiling minus accumulated exemption.
						mBaseExenta = mBase - mConceptoAnual.AcumuladoAnual
					End If
					If mBaseExenta < 0 Then mBaseExenta = 0
					If mBaseExenta > .Item("21").Total Then
						.Item("EX21").Total = .Item("21").Total
						.Item("21").Exento = .Item("21").Total
						.Item("21").Gravado = .Item("21").Total - .Item("21").Exento
					ElseIf mBaseExenta > 0 Then
						.Item("EX21").Total = mBaseExenta
						.Item("21").Exento = mBaseExenta
						.Item("21").Gravado = .Item("21").Total - .Item("21").Exento
					Else
						.Item("EX21").Total = 0
						.Item("21").Exento = 0
						.Item("21").Gravado = .Item("21").Total - .Item("21").Exento
					End If
				Else
					' The non-annual split is the same as in the proportional routine, including a
					' negative Total falling to the full-ceiling branch.
					If mBase > .Item("21").Total And .Item("21").Total >= 0 Then
						.Item("EX21").Total = .Item("21").Total
						.Item("PGR1").Total += (.Item("21").Total - mBase)
						.Item("21").Exento = .Item("21").Total
						.Item("21").Gravado = .Item("21").Total - .Item("21").Exento
					Else
						.Item("EX21").Total = mBase
						.Item("21").Exento = mBase
						.Item("21").Gravado = .Item("21").Total - .Item("21").Exento
					End If
				End If
				' The exempt part is added to the running EXEN total.
				.Item("EXEN").Total += .Item("EX21").Total
			End With
		Catch ex As Exception
			MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' A captured Cap1 is taken as the amount. The amount is fully taxable and added to PGR1; an
	''' uncaptured concept adds its existing Total.
	''' </summary>
	Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
											   ByVal mPERIODO As CLS_PERIODO,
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
	''' Takes the first nonzero of Cap1, Cap2, Cap3 as the amount, regardless of Capturado. When all
	''' three are zero, Total keeps its prior value. Either way it is fully taxable and added to
	''' PGR1.
	''' </summary>
	Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
											   ByVal mPERIODO As CLS_PERIODO,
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
	''' A captured Cap1 becomes the amount. It is fully taxable and added to PGR1.
	''' </summary>
	Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
												ByVal mPERIODO As CLS_PERIODO,
												ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				'----------------------------------------------------------
				'Si se tiene capturado
				'----------------------------------------------------------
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
	''' A captured Cap1 is stored negated, so Total and Gravado are negative. This routine does not
	''' touch PGR1.
	''' </summary>
	Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
												   ByVal mPERIODO As CLS_PERIODO,
												   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS

				If .Item("24").Capturado = True Then
					' Example: Cap1 = 250 gives Total −250 and Gravado −250.
					.Item("24").Total = .Item("24").Cap1 * -1
				End If

				.Item("24").Exento = 0
				.Item("24").Gravado = .Item("24").Total - .Item("24").Exento

			End With
		Catch ex As Exception
			MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
		End Try
	End Function

#End Region

End Class
