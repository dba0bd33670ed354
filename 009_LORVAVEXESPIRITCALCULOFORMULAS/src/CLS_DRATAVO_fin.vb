' Computes the settlement concepts for one worker by filling the Total, Exento and Gravado fields
' of entries in a concept collection keyed by short codes. ProcesarCalculoFiniquito calls the
' methods in a fixed order, and each step reads values that earlier steps wrote, such as DVIG,
' DVAC, EX10, 42 and 45, so moving a call can change results. Most methods branch first on
' Capturado, and captured values in Cap1, Cap2 or Cap3 replace the computed formula. Exempt limits
' come from gPARAMS02 as the daily UMA or the minimum wage, chosen per concept by Exento_UMA or
' AplicaUma. Many perception methods add their taxable share to the running PGR1 total, which is
' read later when the taxable income is closed.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports Procnasa.LORVAVEX.ESPIRIT

Partial Public Class CLS_DRATAVO_fin
	Inherits CLS_DRATAVO

#Region "Variables"
	Private OPERACION As String

#End Region

#Region "Codigo Finiquitos"
	''' <summary>
	''' Computes overtime concepts 10, 11, 17 and 18 from hours or captured amounts. Concepts 10, 17
	''' and 18 share one exempt limit: 10 is split first, and then 17 and 18 each get only what
	''' remains after EX10 and EX17. Only the taxable part of each is added to PGR1.
	''' </summary>
	Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
		Try

			With mCONCEPTOS
				Dim mTRABAJa As CLS_TRABAJADOR = mTRABAJADOR
				' Clearing 10, 11 and EX10 first means an uncaptured concept ends at 0, and the
				' checks for 17 and 18 never read an EX10 left over from an earlier run. Totals of
				' 17 and 18 are not cleared, so if neither capture branch applies they keep the
				' value they came in with.
				.Item("10").Total = 0
				.Item("11").Total = 0
				.Item("EX10").Total = 0
				' The multiplier depends only on Cap1 of concept 10 and doubles the exempt limit
				' of all three concepts. Example: SalarioMinimoDf 200 and Cap1 10 give 200 * 5 * 2
				' = 2000; Cap1 8 gives 1000.
				Dim mTiempoExtra As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)

				If .Item("10").Capturado Then
					' Hours in Cap1 with no amount in Cap2 are paid at twice the hourly rate,
					' where the hourly rate is SueldoDiario / 8. Example: 400 daily and 4 hours
					' give 50 * 2 * 4 = 400. When Cap1 and Cap2 are both nonzero, neither branch
					' runs and Total stays at the 0 set above.
					If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
						.Item("10").Total = (mTRABAJa.SueldoDiario / 8) * 2 * .Item("10").Cap1
					End If
					If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
						.Item("10").Total = .Item("10").Cap2

					End If
					Dim LimiteExento As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * mTiempoExtra
					' A worker at or below the minimum wage gets the whole amount exempt, and
					' nothing goes to PGR1. The limit computed above is not applied in that case.
					If mTRABAJa.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then

						.Item("EX10").Total = .Item("10").Total
						.Item("10").Exento = .Item("10").Total
						.Item("10").Gravado = .Item("10").Total - .Item("10").Exento

					Else
						' Above the minimum, half of the amount is exempt, up to the limit.
						' Example: Total 400 gives 200 exempt and 200 taxable. With Total 5000 and
						' limit 2000, half is 2500, which is over 2000, so 2000 is exempt and 3000
						' is added to PGR1.
						If .Item("10").Total / 2 <= LimiteExento Then
							.Item("EX10").Total = .Item("10").Total / 2
							.Item("PGR1").Total += .Item("10").Total / 2
							.Item("10").Exento = .Item("10").Total / 2
							.Item("10").Gravado = .Item("10").Total - .Item("10").Exento
						Else
							.Item("EX10").Total = LimiteExento
							.Item("PGR1").Total += .Item("10").Total - LimiteExento
							.Item("10").Exento = LimiteExento
							.Item("10").Gravado = .Item("10").Total - .Item("10").Exento
						End If

					End If
				End If
				' Concept 11 is paid at three times the hourly rate and is fully taxable. Example:
				' 400 daily and 2 hours give 50 * 3 * 2 = 300, all of it added to PGR1.
				If .Item("11").Capturado Then
					.Item("11").Total = (mTRABAJa.SueldoDiario / 8) * 3 * .Item("11").Cap1
					.Item("PGR1").Total += .Item("11").Total
					.Item("11").Exento = 0
					.Item("11").Gravado = .Item("11").Total - .Item("11").Exento
				End If
				If .Item("17").Capturado Then
					If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
						' Unlike concept 10, Cap1 here is multiplied by the whole daily wage, not
						' the hourly rate.
						.Item("17").Total = (mTRABAJa.SueldoDiario) * 2 * .Item("17").Cap1
					End If
					If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
						.Item("17").Total = .Item("17").Cap2

					End If
					Dim LimiteExento As Double = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * mTiempoExtra
					If mTRABAJa.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then

						.Item("EX17").Total = .Item("17").Total
						.Item("17").Exento = .Item("17").Total
						.Item("17").Gravado = .Item("17").Total - .Item("17").Exento

					Else
						' The test adds EX10, so 10 and 17 together never exempt more than one
						' limit. Example: limit 2000, EX10 1500 and a 17 total of 1200 give 600 +
						' 1500 = 2100, so EX17 becomes 500 and 700 goes to PGR1.
						If ((.Item("17").Total / 2) + .Item("EX10").Total) <= LimiteExento Then
							.Item("EX17").Total = .Item("17").Total / 2
							.Item("PGR1").Total += .Item("17").Total / 2
							.Item("17").Exento = .Item("17").Total / 2
							.Item("17").Gravado = .Item("17").Total - .Item("17").Exento
						Else
							' This branch runs only when SueldoDiario is above the minimum. In
							' that case EX10 was capped at the limit or is 0, so the remainder is
							' not negative.
							.Item("EX17").Total = LimiteExento - .Item("EX10").Total
							.Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
							.Item("17").Exento = LimiteExento - .Item("EX10").Total
							.Item("17").Gravado = .Item("17").Total - .Item("17").Exento
						End If

					End If
				End If

				If .Item("18").Capturado Then
					If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
						.Item("18").Total = (mTRABAJa.SueldoDiario) * 2 * .Item("18").Cap1
					End If
					If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
						.Item("18").Total = .Item("18").Cap2

					End If
					Dim LimiteExento As Double = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * mTiempoExtra
					If mTRABAJa.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
						.Item("EX18").Total = .Item("18").Total
						.Item("18").Exento = .Item("18").Total
						.Item("18").Gravado = .Item("18").Total - .Item("18").Exento
					Else
						' Concept 18 shares the same limit, after both EX10 and EX17 have been
						' taken out.
						If ((.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total) <= LimiteExento Then
							.Item("EX18").Total = .Item("18").Total / 2
							.Item("PGR1").Total += .Item("18").Total / 2
							.Item("18").Exento = .Item("18").Total / 2
							.Item("18").Gravado = .Item("18").Total - .Item("18").Exento
						Else
							.Item("EX18").Total = LimiteExento - .Item("EX10").Total - .Item("EX17").Total
							.Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total
							.Item("18").Exento = LimiteExento - .Item("EX10").Total - .Item("EX17").Total
							.Item("18").Gravado = .Item("18").Total - .Item("18").Exento
						End If

					End If
				End If

			End With

		Catch ex As Exception
			' The exception is shown and swallowed. Concepts written before the failure keep their
			' new values, and the settlement sequence continues.
			MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Computes Sunday premium 19 as Sundays × SueldoDiario × the PrimaDominical rate. Each Sunday
	''' is exempt up to one daily UMA or minimum wage, and the excess goes to PGR1. Sundays in Cap2
	''' take precedence. The exclusion checks on worker type, department, position and rest day
	''' apply only to the Cap1 path.
	''' </summary>
	Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim MontoExento As Double
		Try
			With mCONCEPTOS

				' The method does anything only if one of Cap1 or Cap2 is nonzero, or the concept
				' is captured. Otherwise Total is left as it came in.
				If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
					If .Item("19").Cap2 <> 0 Then
						' Example: 2 Sundays, 400 daily and a rate of 0.25 give 200. With a 200
						' exemption per Sunday the limit is 400, so all of it is exempt.
						.Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
						MontoExento = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
						If .Item("19").Total > (MontoExento * .Item("19").Cap2) Then
							.Item("EX19").Total = (MontoExento * .Item("19").Cap2)
							.Item("PGR1").Total += .Item("19").Total - (MontoExento * .Item("19").Cap2)
							.Item("19").Exento = (MontoExento * .Item("19").Cap2)
							.Item("19").Gravado = .Item("19").Total - .Item("19").Exento
						Else
							.Item("EX19").Total = .Item("19").Total
							.Item("19").Exento = .Item("19").Total
							.Item("19").Gravado = .Item("19").Total - .Item("19").Exento
						End If
					ElseIf .Item("19").Cap1 <> 0 Then

						' InStr is a substring test on a parameter string. Any worker type
						' contained anywhere in the list counts as a match. A match clears
						' Capturado and leaves without touching Total.
						If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR.TipoTrabajador.Trim) <> 0 Then
							.Item("19").Capturado = False
							Exit Function
						End If
						If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR.ClaveDepartamento.Trim) <> 0 Then
							.Item("19").Capturado = False
							Exit Function
						End If
						If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR.ClavePuesto.Trim) <> 0 Then
							.Item("19").Capturado = False
							Exit Function
						End If

						' A worker with Sunday as either rest day gets no premium on the Cap1
						' path.
						If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
							.Item("19").Capturado = False
							Exit Function
						End If

						.Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
						MontoExento = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
						If .Item("19").Total > (MontoExento * .Item("19").Cap1) Then
							.Item("EX19").Total = (MontoExento * .Item("19").Cap1)
							.Item("PGR1").Total += .Item("19").Total - (MontoExento * .Item("19").Cap1)
							.Item("19").Exento = (MontoExento * .Item("19").Cap1)
							.Item("19").Gravado = .Item("19").Total - .Item("19").Exento
						Else
							.Item("EX19").Total = .Item("19").Total
							.Item("19").Exento = .Item("19").Total
							.Item("19").Gravado = .Item("19").Total - .Item("19").Exento
						End If

					End If
				End If

			End With

		Catch ex As Exception
			MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Sets vacation pay 20A and the vacation-day count used by later steps. A captured value is
	''' Cap1 days × SueldoDiario or the Cap2 amount, fully taxable. Otherwise the days are prorated
	''' since the last anniversary, or taken from a factor table when the settlement key is F09.
	''' Afterwards DVAC gets the days, and concept 21 is seeded with them for the vacation premium.
	''' </summary>
	Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
		With mCONCEPTOS

			Try
				If .Item("20A").Capturado Then
					If .Item("20A").Cap1 <> 0 Then
						.Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
					Else
						.Item("20A").Total = .Item("20A").Cap2
					End If
					.Item("PGR1").Total += .Item("20A").Total
					.Item("20A").Exento = 0
					.Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
				Else

					' Concept 21 is cleared here and in the F09 branch. This makes the block after
					' the If seed its Cap1 from the days computed below.
					If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

						mCONCEPTOS.Item("21").Cap1 = 0
						mCONCEPTOS.Item("21").Capturado = False

						Dim DiasFaltaInjustificada As Double = 0
						Dim dDiasVigencia As Integer
						Dim PrimaVacacional As Double

						' The anniversary is moved back one year if it falls after FechaBaja, so
						' the counted span always ends on the leave date. The day count includes
						' both ends.
						Dim AniversarioVacaciones As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)

						If mFINIQUITO.FechaBaja < AniversarioVacaciones Then
							AniversarioVacaciones = DateAdd(DateInterval.Year, -1, AniversarioVacaciones)
						End If
						dDiasVigencia = DateDiff(DateInterval.Day, AniversarioVacaciones, mFINIQUITO.FechaBaja) + 1

						' The yearly entitlement is spread per day of service. Example:
						' PrestacionVacaciones 12 and 146 days give 12 / 365 * 146 = 4.8 days. At
						' 400 daily that is 1920.
						Dim DiasDeVacaciones As Double = mTRABAJADOR.PrestacionVacaciones / 365
						Dim NumeroDiasProporcionales As Integer = dDiasVigencia
						Dim CuantiaDiasVacaciones As Double = DiasFaltaInjustificada
						CuantiaDiasVacaciones += (DiasDeVacaciones * NumeroDiasProporcionales)
						Dim Cuantia As Double = CuantiaDiasVacaciones * mTRABAJADOR.SueldoDiario
						.Item("20A").Total = Cuantia
						PrimaVacacional = (mTRABAJADOR.PrestacionPrimaVacacional / 100)

						' Cap1 keeps the fractional day count. It is read after this If into DVAC
						' and into Cap1 of concept 21.
						.Item("20A").Cap1 = CuantiaDiasVacaciones
						.Item("20A").Total = Cuantia
						.Item("PGR1").Total += Cuantia
						.Item("20A").Exento = 0
						.Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

					ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

						mCONCEPTOS.Item("21").Cap1 = 0
						mCONCEPTOS.Item("21").Capturado = False

						Dim DiasDeVacaciones As Double

						Dim mOperacion As String = ""
						' The day count from FechaIngreso to FechaBaja includes both ends, before
						' it becomes whole years below.
						Dim mAntiguedadDiasFactor As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
						' Integer division keeps whole years, so the truncation below never
						' changes the value. Example: 548 days give 1 year. Anything under one
						' year becomes 1.
						mAntiguedadDiasFactor = mAntiguedadDiasFactor \ 365
						mAntiguedadDiasFactor = Decimal.Truncate(mAntiguedadDiasFactor)
						mAntiguedadDiasFactor = IIf(mAntiguedadDiasFactor <= 0, 1, mAntiguedadDiasFactor)

						DiasDeVacaciones = 0

						Dim reg_factor As DataRow
						' If no table comes back, DiasDeVacaciones stays 0. An empty table makes
						' Rows.Item(0) throw, and the Catch reports it.
						Dim dt_factor As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mAntiguedadDiasFactor)
						If Not dt_factor Is Nothing Then
							reg_factor = dt_factor.Rows.Item(0)
							' A null VACACIONES_DIF value counts as 0 days.
							DiasDeVacaciones = IIf(Not IsDBNull(reg_factor.Item("VACACIONES_DIF")), reg_factor.Item("VACACIONES_DIF"), 0)
						End If
						' In this branch the amount is not added to PGR1, unlike the prorated
						' branch.
						.Item("20A").Cap1 = DiasDeVacaciones
						.Item("20A").Total = DiasDeVacaciones * mTRABAJADOR.SueldoDiario
						.Item("20A").Exento = 0
						.Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

					End If

				End If
				' DVAC is set on every path, including the captured one. There Cap1 may be 0 when
				' the amount came from Cap2.
				mCONCEPTOS.Item("DVAC").Total = .Item("20A").Cap1

				' Concept 21 is seeded only when it is not captured and its Cap3 and Cap1 are 0.
				' After an uncaptured 20A this is always true, because both branches cleared it.
				' After a captured 20A, any capture already made on 21 is kept.
				If mCONCEPTOS.Item("21").Cap3 = 0 And Not mCONCEPTOS.Item("21").Capturado Then

					If mCONCEPTOS.Item("21").Cap1 = 0 And Not mCONCEPTOS.Item("21").Capturado Then
						mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
						mCONCEPTOS.Item("21").Capturado = True
					End If
				End If

			Catch ex As Exception
				MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
			End Try

		End With
	End Function

	''' <summary>
	''' Pays the unused vacation balance 20B as days × SueldoDiario, fully taxable, and not added to
	''' PGR1. Captured days come from Cap1. Otherwise, when PagaVac is "SI", the first matching row
	''' of gdtVACACIONESSALDOS gives the balance, the entitlement and the duration. With no row
	''' found, every value is 0.
	''' </summary>
	Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
		Try
			With mCONCEPTOS

				' These are Integer, so fractional values from the row or from Cap1 are rounded to
				' whole days by the implicit conversion.
				Dim DiasSaldoVacaciones As Integer = 0
				Dim DiasVacacionesVigencia As Integer = 0
				Dim DiasVacacionesPago As Integer = 0
				If .Item("20B").Capturado Then
					DiasSaldoVacaciones = .Item("20B").Cap1
				Else
					If mFINIQUITO.PagaVac = "SI" Then
						Dim rsVacaciones() As DataRow
						rsVacaciones = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & mFINIQUITO.ClaveTrabajador & "'")
						If rsVacaciones.Length > 0 Then
							DiasSaldoVacaciones = rsVacaciones(0)("SALDO")
							DiasVacacionesVigencia = rsVacaciones(0)("PRESTACION")
							DiasVacacionesPago = rsVacaciones(0)("DURACION")
							.Item("20B").Cap1 = DiasSaldoVacaciones
							.Item("20B").Cap2 = DiasVacacionesVigencia
							.Item("20B").Cap3 = DiasVacacionesPago
						End If
					End If
				End If

				' All three Cap fields are written again on every path. On the captured path only
				' Cap1 was read, so Cap2 and Cap3 become 0.
				.Item("20B").Cap1 = DiasSaldoVacaciones
				.Item("20B").Cap2 = DiasVacacionesVigencia
				.Item("20B").Cap3 = DiasVacacionesPago
				.Item("20B").Total = DiasSaldoVacaciones * mTRABAJADOR.SueldoDiario
				.Item("20B").Exento = 0
				.Item("20B").Gravado = .Item("20B").Total

			End With
		Catch ex As Exception
			MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Chooses the captured routine when concept 21 is captured or has Cap3. Otherwise it uses the
	''' proportional routine. Because p_20A marks 21 as captured when it seeds Cap1, a settlement
	''' that runs p_20A first reaches the captured routine here.
	''' </summary>
	Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS

				If .Item("21").Capturado Or .Item("21").Cap3 <> 0 Then
					p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
				Else
					p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
				End If

			End With
		Catch ex As Exception
			MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
		End Try
	End Function
#End Region

#Region "Codigo Finiquito"

	''' <summary>
	''' Computes the Christmas bonus 30. A captured Cap1 or Cap2 is taken directly as the amount,
	''' not as days. Otherwise the days are prorated from January 1 or the hire date, minus
	''' absences, or taken from a factor table for key F09. The amount is then split against a
	''' yearly exempt limit of 30 daily UMA or minimum wages, less EX30 already accumulated this
	''' year.
	''' </summary>
	Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
		Try
			With mCONCEPTOS
				Dim mTRABAJa As CLS_TRABAJADOR = mTRABAJADOR
				If .Item("30").Capturado Then
					If .Item("30").Cap1 <> 0 Then
						.Item("30").Total = .Item("30").Cap1
					ElseIf .Item("30").Cap2 <> 0 Then
						.Item("30").Total = .Item("30").Cap2
					Else
						.Item("30").Total = 0
					End If
				Else
					If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

						' Day and month are both 01, so this string reads the same whether the
						' culture puts day or month first. It uses the year of FechaBaja.
						Dim mOrigen As Date = "01/01/" & mFINIQUITO.FechaBaja.Year.ToString

						' The span starts at whichever is later, January 1 of the leave year or
						' the hire date.
						If mFINIQUITO.FechaIngreso >= mOrigen Then
							mOrigen = mFINIQUITO.FechaIngreso
						End If

						Dim dAusentismos As DataTable = mTRABAJa.GetAusentismos
						Dim dPaga As Integer
						Dim mCondicion As String
						' mAufaltas stays 0 when the worker has no absence table.
						Dim mAufaltas As Integer
						If Not dAusentismos Is Nothing Then
							' Dates go into the DataTable filter between # signs in month-first
							' form, which the filter syntax reads regardless of culture. Both ends
							' are inclusive, and only types F, P, X and S reduce the days.
							mCondicion = "(fecha_ausentismo>=#" & Format(mOrigen, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
							mAufaltas = dAusentismos.Select(mCondicion).Length
						End If

						' Example: a hire before the year and a leave date of June 30 in a
						' non-leap year give 181 days. Minus 5 absences that is 176. With
						' PrestacionAguinaldo 15, that is 15 / 365 * 176 ≈ 7.23 days, or ≈ 2893.15
						' at 400 daily.
						Dim dDiasVigencia As Integer = DateDiff(DateInterval.Day, mOrigen, mFINIQUITO.FechaBaja) + 1 - mAufaltas

						Dim DiasDeAguinaldo As Double = mTRABAJa.PrestacionAguinaldo / 365
						Dim NumeroDiasProporcionales As Integer = dDiasVigencia
						Dim CuantiaDiasAguinaldo As Double = (DiasDeAguinaldo * NumeroDiasProporcionales)
						Dim Cuantia As Double = CuantiaDiasAguinaldo * mTRABAJa.SueldoDiario
						.Item("30").Cap1 = (DiasDeAguinaldo * NumeroDiasProporcionales)
						.Item("30").Total = Cuantia

					ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

						Dim mOperacion As String = ""
						Dim mAntiguedadDiasFactor As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
						mAntiguedadDiasFactor = mAntiguedadDiasFactor \ 365
						mAntiguedadDiasFactor = Decimal.Truncate(mAntiguedadDiasFactor)
						mAntiguedadDiasFactor = IIf(mAntiguedadDiasFactor <= 0, 1, mAntiguedadDiasFactor)

						' Declared as Integer, so a fractional AGUINALDO_DIF is rounded to whole
						' days. An empty factor table throws at Rows.Item(0), and the Catch
						' reports it.
						Dim mDiasAguinaldo As Integer = 0
						Dim mDiasAguinaldofactor As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mAntiguedadDiasFactor)
						If Not mDiasAguinaldofactor Is Nothing Then
							Dim reg_factor As DataRow = mDiasAguinaldofactor.Rows.Item(0)
							mDiasAguinaldo = IIf(Not IsDBNull(reg_factor.Item("AGUINALDO_DIF")), reg_factor.Item("AGUINALDO_DIF"), 0)
						End If

						.Item("30").Cap1 = mDiasAguinaldo
						.Item("30").Total = mDiasAguinaldo * mTRABAJa.SueldoDiario

					End If
				End If
				' Example: UMA_Diario 100 gives a yearly limit of 3000. If 1000 was already exempt
				' this year, 2000 remains. The floor of 0 keeps a year that has used more than the
				' limit from giving a negative exemption.
				Dim mCantidadExenta As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
				mCantidadExenta = mCantidadExenta - mANUALES.Item("EX30").AcumuladoAnual
				mCantidadExenta = IIf(mCantidadExenta < 0, 0, mCantidadExenta)

				' If Total equals the remaining limit exactly, all of it is exempt.
				If .Item("30").Total > mCantidadExenta And mCantidadExenta > 0 Then
					.Item("EX30").Total = mCantidadExenta
					.Item("30").Exento = mCantidadExenta
					.Item("30").Gravado = .Item("30").Total - .Item("30").Exento
				ElseIf .Item("30").Total <= mCantidadExenta And mCantidadExenta > 0 Then
					.Item("EX30").Total = .Item("30").Total
					.Item("30").Exento = .Item("30").Total
					.Item("30").Gravado = .Item("30").Total - .Item("30").Exento
				ElseIf mCantidadExenta = 0 Then
					.Item("EX30").Total = 0
					.Item("30").Exento = 0
					.Item("30").Gravado = .Item("30").Total - .Item("30").Exento
				End If
			End With

		Catch ex As Exception
			MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Computes severance 32. Captured, and with a key other than F05: Cap1 days × SueldoDiario,
	''' else the Cap2 or Cap3 amount. Not captured: the first nonzero of AntiguedadMonto,
	''' IndemnizacionMeses (30 days each), IndeminizacionDias or AntiguedadDias. If all are 0, Total
	''' is left unchanged. For key F05, captured or not, the same order is used but the daily rate
	''' is Cap3 instead of SueldoDiario.
	''' </summary>
	Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

		Try
			With mCONCEPTOS.Item("32")
				If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
					If .Cap1 <> 0 Then
						.Total = .Cap1 * mTRABAJADOR.SueldoDiario
					ElseIf .Cap2 <> 0 Then
						.Total = .Cap2
					ElseIf .Cap3 <> 0 Then
						.Total = .Cap3
					Else
						.Total = 0
					End If
				ElseIf mFINIQUITO.ClaveFiniquito <> "F05" Then
					If mFINIQUITO.AntiguedadMonto <> 0 Then
						' Cap1 is worked back to days from the fixed amount. Example: 12000 at 400
						' daily gives 30 days.
						.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
						.Total = mFINIQUITO.AntiguedadMonto
					ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
						' Example: 3 months give 90 days, and at 400 daily a total of 36000.
						.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
						.Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
					ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
						.Cap1 = mFINIQUITO.IndeminizacionDias
						.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
					ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
						.Cap1 = mFINIQUITO.AntiguedadDias
						.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
					End If
				Else
					If mFINIQUITO.AntiguedadMonto <> 0 Then
						' In the F05 branch Cap3 holds the daily rate for both the day count and
						' the totals.
						.Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
						.Total = mFINIQUITO.AntiguedadMonto
					ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
						.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
						.Total = mFINIQUITO.IndemnizacionMeses * 30 * .Cap3
					ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
						.Cap1 = mFINIQUITO.IndeminizacionDias
						.Total = mFINIQUITO.IndeminizacionDias * .Cap3
					ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
						.Cap1 = mFINIQUITO.AntiguedadDias
						.Total = mFINIQUITO.AntiguedadDias * .Cap3
					End If

				End If
			End With
		Catch ex As Exception
			MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Computes concept 32A from a years factor. A capture supplies the factor in Cap1 and the
	''' amount in Cap2. Otherwise the factor is AntiguedadDias / 365, rounded up to the next whole
	''' year when the fraction is at least 0.49 and otherwise kept fractional. When key F03 applies
	''' or Antiguedad is at least 15, Cap1 and Total are replaced by the formula. Total is then
	''' fully taxable.
	''' </summary>
	Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
		Try
			Dim mSalarioMinimoActual As Double = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
			Dim mFactor As Double

			If mCONCEPTOS.Item("32A").Capturado Then
				mFactor = mCONCEPTOS.Item("32A").Cap1
				mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
			Else
				mFactor = mFINIQUITO.AntiguedadDias
				' Example: 2010 days give about 5.507, so the factor becomes 6. 2000 days give
				' about 5.479, whose fraction is under 0.49, so 5.479 is kept as it is.
				mFactor = mFactor / 365
				Dim mFactorfracciones As Double = mFactor - Decimal.Truncate(mFactor)
				If mFactorfracciones >= 0.49 Then
					mFactor = Decimal.Truncate(mFactor) + 1
				Else
					mFactor = mFINIQUITO.AntiguedadDias / 365
				End If
			End If
			' These blocks overwrite even a captured Cap2 amount whenever the factor is positive.
			' When both conditions hold they compute the same value twice.
			If mFactor > 0 Then
				If mFINIQUITO.ClaveFiniquito = "F03" Then
					mCONCEPTOS.Item("32A").Cap1 = mFactor * (mTRABAJADOR.Antiguedad * 365)
					mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
				End If
				If mTRABAJADOR.Antiguedad >= 15 Then
					mCONCEPTOS.Item("32A").Cap1 = mFactor * (mTRABAJADOR.Antiguedad * 365)
					mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
				End If
			End If
			mCONCEPTOS.Item("32A").Exento = 0
			mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento

		Catch ex As Exception
			MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Concept 32B is set only from a captured Cap1 amount. No exempt or taxable split is made
	''' here.
	''' </summary>
	Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				If .Item("32B").Capturado Then
					.Item("32B").Total = .Item("32B").Cap1

				End If
			End With

		Catch ex As Exception
			MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Computes seniority premium 33, with the daily base capped at twice the UMA or minimum wage.
	''' A captured Cap1 is days × the capped base, else the Cap2 amount. Otherwise, for key F03 or
	''' Antiguedad of 15 or more, years are rounded (a fraction of 0.49 or more rounds up, otherwise
	''' down). The total is then the capped base × PrimaAntiguedad × years, and Cap1 stores
	''' PrimaAntiguedad.
	''' </summary>
	Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
		Dim mSalarioMinimo As Double
		Dim mAntiguedad As Double = 0
		Try
			mSalarioMinimo = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
			If mCONCEPTOS.Item("33").Capturado Then
				If mCONCEPTOS.Item("33").Cap1 <> 0 Then
					If mTRABAJADOR.SueldoDiario > (mSalarioMinimo * 2) Then
						mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (mSalarioMinimo * 2)
					Else
						mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
					End If
				ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
					mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
				Else
					mCONCEPTOS.Item("33").Total = 0
				End If
			Else
				If mFINIQUITO.ClaveFiniquito = "F03" Then
					mAntiguedad = mFINIQUITO.Antiguedad
					Dim mFactorfracciones As Double = mAntiguedad - Decimal.Truncate(mAntiguedad)
					If mFactorfracciones >= 0.49 Then
						mAntiguedad = Decimal.Truncate(mAntiguedad) + 1
					Else
						mAntiguedad = Decimal.Truncate(mAntiguedad)
					End If
					If mTRABAJADOR.SueldoDiario > (mSalarioMinimo * 2) Then
						mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
						' Example: minimum 200 and daily 500 give a base of 400. With
						' PrimaAntiguedad 12 and 6.5 years rounded to 7, that is 400 * 12 * 7 =
						' 33600.
						mCONCEPTOS.Item("33").Total = (mSalarioMinimo * 2) * mFINIQUITO.PrimaAntiguedad * mAntiguedad
					Else
						mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
						mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mAntiguedad
					End If
				End If
				' When both conditions hold, this block runs after the F03 block and computes the
				' same result again.
				If mTRABAJADOR.Antiguedad >= 15 Then
					mAntiguedad = mFINIQUITO.Antiguedad
					Dim mFactorfracciones As Double = mAntiguedad - Decimal.Truncate(mAntiguedad)
					If mFactorfracciones >= 0.49 Then
						mAntiguedad = Decimal.Truncate(mAntiguedad) + 1
					Else
						mAntiguedad = Decimal.Truncate(mAntiguedad)
					End If

					If mTRABAJADOR.SueldoDiario > (mSalarioMinimo * 2) Then
						mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
						mCONCEPTOS.Item("33").Total = (mSalarioMinimo * 2) * mFINIQUITO.PrimaAntiguedad * mAntiguedad
					Else
						mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
						mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mAntiguedad
					End If
				End If
			End If
		Catch ex As Exception
			MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
		End Try
	End Function

#Region "Codigo Captura Finiquito"
	''' <summary>
	''' Concept 40B takes a captured Cap1 amount. Otherwise it keeps whatever Total it has. Either
	''' way its Total is added to PGR1 as fully taxable. p_41C runs after this and can overwrite
	''' 40B's Total without that value reaching PGR1 here.
	''' </summary>
	Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

		Try
			With mCONCEPTOS

				If .Item("40B").Capturado Then
					.Item("40B").Total = .Item("40B").Cap1

				End If
				.Item("PGR1").Total += .Item("40B").Total
				.Item("40B").Exento = 0
				.Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
			End With

		Catch ex As Exception
			MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Concept 41A takes Cap2 over Cap1 as the amount when captured, and copies it into 53E. Its
	''' Total goes to PGR1 whether captured or not, fully taxable.
	''' </summary>
	Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

		Try
			With mCONCEPTOS

				If .Item("41A").Capturado Then
					If .Item("41A").Cap2 <> 0 Then
						.Item("41A").Total = .Item("41A").Cap2
					Else
						.Item("41A").Total = .Item("41A").Cap1
					End If
					.Item("53E").Total = .Item("41A").Total
				End If
				.Item("PGR1").Total += .Item("41A").Total
				.Item("41A").Exento = 0
				.Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
			End With

		Catch ex As Exception
			MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Concept 41C is Cap1 days × SueldoDiario when captured. The same amount is written into 40B
	''' as fully taxable. Example: 2 days at 400 give 800 in both.
	''' </summary>
	Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			With mCONCEPTOS
				If .Item("41C").Capturado Then
					.Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
					.Item("40B").Total = .Item("41C").Total
					.Item("40B").Exento = 0
					.Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
				End If
				.Item("PGR1").Total += .Item("41C").Total
				.Item("41C").Exento = 0
				.Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
		End Try
	End Function
#End Region

	''' <summary>
	''' Sets savings-fund payout 44, fully exempt, and writes EX44 with plain assignment. p_44A then
	''' adds to EX44, so this must run first. The captured amount is the first nonzero Cap.
	''' Otherwise it is the saldo of 54 plus this run's concept 42, so p_42 must already have run.
	''' Example: saldo 5000 and 42 of 200 give 5200.
	''' </summary>
	Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

		Try

			Dim mPrestamosFA As CLS_CONCEPTO = mCONCEPTOS.Item("44")

			If mPrestamosFA.Capturado Then
				If mPrestamosFA.Cap1 <> 0 Then
					mPrestamosFA.Total = mPrestamosFA.Cap1
				ElseIf mPrestamosFA.Cap2 <> 0 Then
					mPrestamosFA.Total = mPrestamosFA.Cap2
				ElseIf mPrestamosFA.Cap3 <> 0 Then
					mPrestamosFA.Total = mPrestamosFA.Cap3
				Else
					mPrestamosFA.Total = 0
				End If
				mPrestamosFA.Exento = mPrestamosFA.Total
				mCONCEPTOS.Item("EX44").Total = mPrestamosFA.Exento

			Else

				' Without a saldo 54, Total and Exento keep their incoming values, and concept 42
				' is still added on top.
				If mSALDOS.Item("54") IsNot Nothing Then
					mPrestamosFA.Total = mSALDOS.Item("54").Saldo
					mPrestamosFA.Exento = mSALDOS.Item("54").Saldo
				End If
				mPrestamosFA.Total += mCONCEPTOS.Item("42").Total
				mPrestamosFA.Exento += mCONCEPTOS.Item("42").Total
				mCONCEPTOS.Item("EX44").Total = mPrestamosFA.Exento
			End If
		Catch ex As Exception
			MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Same as p_44 but uses saldo 54A. It adds to EX44 instead of replacing it, so EX44 ends as
	''' the sum of both payouts.
	''' </summary>
	Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
		Try

			Dim mPrestamosFA As CLS_CONCEPTO = mCONCEPTOS.Item("44A")
			If mPrestamosFA.Capturado Then
				If mPrestamosFA.Cap1 <> 0 Then
					mPrestamosFA.Total = mPrestamosFA.Cap1
				ElseIf mPrestamosFA.Cap2 <> 0 Then
					mPrestamosFA.Total = mPrestamosFA.Cap2
				ElseIf mPrestamosFA.Cap3 <> 0 Then
					mPrestamosFA.Total = mPrestamosFA.Cap3
				Else
					mPrestamosFA.Total = 0
				End If
				mPrestamosFA.Exento = mPrestamosFA.Total
				mCONCEPTOS.Item("EX44").Total += mPrestamosFA.Exento
			Else

				If mSALDOS.Item("54A") IsNot Nothing Then
					mPrestamosFA.Total = mSALDOS.Item("54A").Saldo
					mPrestamosFA.Exento = mSALDOS.Item("54A").Saldo
				End If
				mPrestamosFA.Total += mCONCEPTOS.Item("42").Total
				mPrestamosFA.Exento += mCONCEPTOS.Item("42").Total
				mCONCEPTOS.Item("EX44").Total += mPrestamosFA.Exento
			End If
		Catch ex As Exception
			MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Computes food vouchers 45 and mirrors them into 49 and EX49. Uncaptured, the amount is
	''' SueldoDiario × days × a rate chosen by worker type. It is exempt up to 30 daily UMA or
	''' minimum wages. A captured Cap1 amount is treated as fully exempt in 49.
	''' </summary>
	Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
									   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
									   ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			With mCONCEPTOS
				Dim mVigenteMesAnterior = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
				Dim mVigenteMesActual = CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
				Dim DiasVigentes As Integer

				' DNOM wins whenever it is nonzero, and DVIG is used only when DNOM is 0. When
				' both are 0, none of the branches runs and the count starts at 0.
				If .Item("DVIG").Total <> 0 And .Item("DNOM").Total = 0 Then
					DiasVigentes = .Item("DVIG").Total
				ElseIf .Item("DVIG").Total = 0 And .Item("DNOM").Total <> 0 Then
					DiasVigentes = .Item("DNOM").Total
				ElseIf .Item("DVIG").Total <> 0 And .Item("DNOM").Total <> 0 Then
					DiasVigentes = .Item("DNOM").Total
				End If
				' SEPD and DPEND are added on top. The result is stored as Integer, so a
				' fractional sum is rounded.
				DiasVigentes = DiasVigentes + .Item("SEPD").Total + .Item("DPEND").Total

				Dim mSalarioMinimo As Double = (IIf(.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30
				Dim mValesDeDespensaMes As Double = 0
				.Item("45").Total = mValesDeDespensaMes
				If .Item("45").Capturado Then
					mValesDeDespensaMes = .Item("45").Cap1
					.Item("45").Total = mValesDeDespensaMes
					.Item("49").Total = .Item("45").Total
					.Item("EX49").Total = mValesDeDespensaMes
					.Item("49").Exento = mValesDeDespensaMes
					.Item("49").Gravado = .Item("49").Total - .Item("EX49").Total
				Else
					Dim mValesDeDespensaDiarios As Double

					' A worker type starting with "S" uses ValesDespensaSp. Every other type uses
					' ValesDespensaCp.
					If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
						mValesDeDespensaDiarios = gPARAMS02.ValesDespensaSp
					Else
						mValesDeDespensaDiarios = gPARAMS02.ValesDespensaCp
					End If
					' Example: 400 daily × 15 days × 0.1 = 600. Against a limit of 200 * 30 =
					' 6000, all 600 is exempt.
					mValesDeDespensaMes = (mTRABAJADOR.SueldoDiario * DiasVigentes) * mValesDeDespensaDiarios
					.Item("45").Total = mValesDeDespensaMes
					Dim mExento As Double = IIf(.Item("45").Total <= mSalarioMinimo, .Item("45").Total, mSalarioMinimo)
					.Item("49").Total = .Item("45").Total
					.Item("EX49").Total = mExento
					.Item("49").Exento = mExento
					.Item("49").Gravado = .Item("49").Total - .Item("49").Exento
					.Item("45").Exento = mExento
					.Item("45").Gravado = .Item("45").Total - mExento

				End If
			End With

		Catch ex As Exception
			MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
		End Try


	End Function

	''' <summary>
	''' Computes voucher complement 45A, reset to 0 first so an uncaptured concept ends at 0. A
	''' captured Cap2 is taken as the amount. Otherwise Cap1 is a 30-day monthly rate prorated over
	''' the payroll days and capped at the rounded monthly limit. The result is added to PGR1 as
	''' fully taxable.
	''' </summary>
	Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

		Try

			With mCONCEPTOS

				.Item("45A").Total = 0

				mTRABAJADOR.LoadKardexBasico()
				Dim mDiasdelMes As Double = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
				Dim mDiasdelMesaAnterior As Double


				' Payroll days are DVIG + DVAC + SEPD + DPEND − DAUS + DIASO. DVAC here is the
				' value p_20A wrote.
				Dim mDiasNomina As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
				mDiasNomina = mDiasNomina - .Item("DAUS").Total
				mDiasNomina = mDiasNomina + .Item("DIASO").Total

				Dim mAcumulados As Double = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
				mAcumulados = mAcumulados - mANUALES.Item("DAUS").AcumuladoMensual
				mAcumulados = mAcumulados + mANUALES.Item("DIASO").AcumuladoMensual

				Dim LimiteExento As Double = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
				' The limit is rounded to whole units before it is compared.
				LimiteExento = Math.Round(LimiteExento, 0)
				If .Item("45A").Capturado Then
					If .Item("45A").Cap2 <> 0 Then
						.Item("45A").Total = .Item("45A").Cap2
					Else
						' Example: Cap1 900 and 20 days give 900 / 30 * 20 = 600. That is under a
						' limit of 6000, so it stays 600.
						.Item("45A").Total = (.Item("45A").Cap1 / 30) * mDiasNomina
						If .Item("45A").Total > LimiteExento Then
							.Item("45A").Total = LimiteExento
						End If
					End If

				End If
				.Item("PGR1").Total += .Item("45A").Total

				.Item("45A").Exento = 0
				.Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
		End Try
	End Function


	''' <summary>
	''' Concept 49Y is the first nonzero captured Cap, or otherwise the saldo of concept 64 when
	''' present. With no saldo its Total is left unchanged. No exempt or taxable split is made here.
	''' </summary>
	Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

		Try
			Dim mPrestamoFA As CLS_CONCEPTO = mCONCEPTOS.Item("49Y")
			If mPrestamoFA.Capturado Then
				If mPrestamoFA.Cap1 <> 0 Then
					mPrestamoFA.Total = mPrestamoFA.Cap1
				ElseIf mPrestamoFA.Cap2 <> 0 Then
					mPrestamoFA.Total = mPrestamoFA.Cap2
				ElseIf mPrestamoFA.Cap3 <> 0 Then
					mPrestamoFA.Total = mPrestamoFA.Cap3
				Else
					mPrestamoFA.Total = 0
				End If
			Else
				If mSALDOS.Item("64") IsNot Nothing Then
					mPrestamoFA.Total = mSALDOS.Item("64").Saldo
				End If
			End If
		Catch ex As Exception
			MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Concept 49Z is set only from a captured Cap. An uncaptured one keeps its Total.
	''' </summary>
	Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

		Try
			Dim mPrestamoFA As CLS_CONCEPTO = mCONCEPTOS.Item("49Z")
			If mPrestamoFA.Capturado Then
				If mPrestamoFA.Cap1 <> 0 Then
					mPrestamoFA.Total = mPrestamoFA.Cap1
				ElseIf mPrestamoFA.Cap2 <> 0 Then
					mPrestamoFA.Total = mPrestamoFA.Cap2
				ElseIf mPrestamoFA.Cap3 <> 0 Then
					mPrestamoFA.Total = mPrestamoFA.Cap3
				Else
					mPrestamoFA.Total = 0
				End If
			End If

		Catch ex As Exception
			MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
		End Try

	End Function


	''' <summary>
	''' Hands the tax step to CalculaISRFiniquitoIncisoC. Overridable, so a derived class can change
	''' the tax method and keep the rest of the sequence.
	''' </summary>
	Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)

		Try
			CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
		Catch ex As Exception
			MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
		End Try

	End Function

	''' <summary>
	''' Deduction 53 takes a captured Cap1. Otherwise it mirrors voucher concept 45, floored at 0,
	''' so p_45_ValesDespensa_FIN must run first.
	''' </summary>
	Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

		Try
			With mCONCEPTOS
				If .Item("53").Capturado Then
					.Item("53").Total = .Item("53").Cap1
				Else
					If .Item("45").Total < 0 Then
						.Item("53").Total = 0
					Else
						.Item("53").Total = .Item("45").Total
					End If
				End If
			End With

		Catch ex As Exception
			MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
		End Try

	End Function


	''' <summary>
	''' Concept 54B is the first nonzero captured Cap. Otherwise, when saldo 54 exists, it is saldo
	''' 54 plus saldo 54A (or 0), plus twice this run's 42, minus 54B already accumulated this year.
	''' Example: 5000 + 3000 + 2 * 200 − 1000 = 7400.
	''' </summary>
	Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

		Try
			Dim mAcumulado As Double = mANUALES.Item("54B").AcumuladoAnual
			Dim mPrestamoFA As CLS_CONCEPTO = mCONCEPTOS.Item("54B")
			If mPrestamoFA.Capturado Then
				If mPrestamoFA.Cap1 <> 0 Then
					mPrestamoFA.Total = mPrestamoFA.Cap1
				ElseIf mPrestamoFA.Cap2 <> 0 Then
					mPrestamoFA.Total = mPrestamoFA.Cap2
				ElseIf mPrestamoFA.Cap3 <> 0 Then
					mPrestamoFA.Total = mPrestamoFA.Cap3
				Else
					mPrestamoFA.Total = 0
				End If
			Else
				If mSALDOS.Item("54") IsNot Nothing Then
					mPrestamoFA.Total = mSALDOS.Item("54").Saldo + If(mSALDOS.Item("54A") IsNot Nothing, mSALDOS.Item("54A").Saldo, 0) + (mCONCEPTOS.Item("42").Total * 2) - mAcumulado
				End If
			End If
		Catch ex As Exception
			MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
		End Try

	End Function

	''' <summary>
	''' Computes union dues 58, reset to 0 first. A capture gives Cap1. Otherwise, only with DVIG
	''' nonzero, a fixed CuotaSindicalMonto applies under the first condition, and otherwise workers
	''' of category "S" pay 3 percent of the daily wage per counted day.
	''' </summary>
	Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
											ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				Dim mSalarioMinimo As Double = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
				Dim mSindicales As Double
				.Item("58").Total = 0
				If .Item("58").Capturado Then
					.Item("58").Total = .Item("58").Cap1
				Else
					If .Item("DVIG").Total <> 0 Then
						' The two parenthesized groups are joined by Or. The second group, company
						' "005" with a branch other than "005", takes the fixed amount without
						' checking category or whether the amount is nonzero.
						If (mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (mTRABAJADOR.ClaveCompania.Trim <> "001" And mTRABAJADOR.ClaveCompania.Trim <> "002" And mTRABAJADOR.ClaveCompania.Trim <> "003" And mTRABAJADOR.ClaveCompania.Trim <> "004" And mTRABAJADOR.ClaveCompania.Trim <> "006" And mTRABAJADOR.ClaveCompania.Trim <> "012" And mTRABAJADOR.ClaveCompania.Trim <> "009")) Or (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim <> "005") Then
							.Item("58").Total = gPARAMS02.CuotaSindicalMonto
						ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" Then
							' Example: DVIG 15, DPEND 1 and DAUS 2 give 14 days. At 400 daily that
							' is 400 * 0.03 * 14 = 168.
							mSindicales = .Item("DVIG").Total + .Item("DPEND").Total - .Item("DAUS").Total
							.Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.03) * mSindicales
						End If
					End If
				End If
			End With

		Catch ex As Exception
			MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
		End Try

	End Function

	''' <summary>
	''' For companies "009" and "012", category "S" and at least one payroll day, concept 58A tops
	''' the month's total up to 69. Example: 40 already taken this month gives 29. Once 69 is
	''' reached, Total is left as it came in.
	''' </summary>
	Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

		Try
			With mCONCEPTOS
				If (mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012") AndAlso (mTRABAJADOR.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1) Then
					If .Item("58A").Capturado Then
						.Item("58A").Total = .Item("58A").Cap1
					ElseIf mANUALES.Item("58A").AcumuladoMensual < 69 Then
						.Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
					End If
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Same top-up rule as 58A, but to a monthly total of 5.
	''' </summary>
	Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				If (mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012") AndAlso (mTRABAJADOR.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1) Then
					If .Item("58B").Capturado Then
						.Item("58B").Total = .Item("58B").Cap1
					ElseIf mANUALES.Item("58B").AcumuladoMensual < 5 Then
						.Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
					End If
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Concept 66 applies only when concept 56 has a nonzero Total, so the credit deduction must
	''' run first. A capture takes the first nonzero Cap. Otherwise it tops the bimonthly
	''' accumulation up to PolizaSeguroInfonavit, and is 0 once that amount is reached.
	''' </summary>
	Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
											  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

		Try
			With mCONCEPTOS
				If (.Item("56").Total <> 0) Then
					If .Item("66").Capturado Then
						If .Item("66").Cap1 <> 0 Then
							.Item("66").Total = .Item("66").Cap1
						ElseIf .Item("66").Cap2 <> 0 Then
							.Item("66").Total = .Item("66").Cap2
						ElseIf .Item("66").Cap3 <> 0 Then
							.Item("66").Total = .Item("66").Cap3
						Else
							.Item("66").Total = .Item("66").Cap1
						End If
					Else
						If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
							.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
						Else
							.Item("66").Total = 0
						End If
					End If
				Else
					.Item("66").Total = 0
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
		End Try

	End Function

	''' <summary>
	''' Concept 99 changes only when captured, taking Cap1.
	''' </summary>
	Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS.Item("99")
				If .Capturado Then
					.Total = .Cap1
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
		End Try
	End Function



	''' <summary>
	''' Counts incapacity days DINCAP as rows of type "I" in the worker's absence table, one row per
	''' day. The range is the cutoff dates when TipoCorteIncapacidades is "A", otherwise the period
	''' dates. A movement date inside the range moves the start up to it. A captured Cap1 replaces
	''' the count.
	''' </summary>
	Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

		Try

			Dim mCondicion As String
			Dim mCuantos As Integer = 0
			Dim dAusentismos As DataTable
			With mCONCEPTOS
				If .Item("DINCAP").Capturado Then
					.Item("DINCAP").Total = .Item("DINCAP").Cap1
				Else

					Dim mInicioPeriodo As Date
					Dim mFinPeriodo As Date
					If gPARAMS02.TipoCorteIncapacidades = "A" Then
						mInicioPeriodo = mPERIODO.FechaCorteInicial
						mFinPeriodo = mPERIODO.FechaCorteFinal
					Else
						mInicioPeriodo = mPERIODO.FechaInicial
						mFinPeriodo = mPERIODO.FechaFinal
					End If

					' Example: a period of the 1st to the 15th and a last movement on the 10th
					' count only the 10th to the 15th.
					If mTRABAJADOR.FechaUltimoMov >= mInicioPeriodo And mTRABAJADOR.FechaUltimoMov <= mFinPeriodo Then
						mInicioPeriodo = mTRABAJADOR.FechaUltimoMov
					End If

					dAusentismos = mTRABAJADOR.GetAusentismos
					If Not dAusentismos Is Nothing Then
						mCondicion = "(fecha_ausentismo>=#" & Format(mInicioPeriodo, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFinPeriodo, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
						mCuantos = dAusentismos.Select(mCondicion).Length
					End If
					.Item("DINCAP").Total = mCuantos
				End If
			End With

		Catch ex As Exception
			MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
		End Try

	End Function

	''' <summary>
	''' Counts unjustified absences DIASF, only when PagoVigencia is "NO". Otherwise an uncaptured
	''' DIASF is left unchanged. A captured Cap1 replaces the count.
	''' </summary>
	Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim mCondicion As String
		Dim mCuantos As Integer = 0
		Try
			With mCONCEPTOS
				If .Item("DIASF").Capturado Then
					.Item("DIASF").Total = .Item("DIASF").Cap1
				Else
					If gPARAMS02.PagoVigencia = "NO" Then
						Dim mInicioPeriodo As Date
						Dim mFinPeriodo As Date
						If gPARAMS02.TipoCorteAusentismo = "A" Then
							mInicioPeriodo = mPERIODO.FechaCorteInicial
							mFinPeriodo = mPERIODO.FechaCorteFinal
						Else
							mInicioPeriodo = mPERIODO.FechaInicial
							mFinPeriodo = mPERIODO.FechaFinal
						End If

						If mTRABAJADOR.FechaUltimoMov >= mInicioPeriodo And mTRABAJADOR.FechaUltimoMov <= mFinPeriodo Then
							mInicioPeriodo = mTRABAJADOR.FechaUltimoMov
						End If

						' The count is every gdtFALTAS row for this worker's key. The filter has
						' no date condition.
						mCondicion = "(cve146='" & mTRABAJADOR.Clave.Trim & "')"
						mCuantos = MOD_TABLAS.gdtFALTAS.Select(mCondicion).Length
						' Payroll type "1" is capped at 6 absences. Example: 8 rows give 6.
						If (mTRABAJADOR.ClaveTipoNomina.Trim = "1") And (mCuantos > 6) Then
							mCuantos = 6
						End If

						.Item("DIASF").Cap1 = mCuantos
						.Item("DIASF").Total = mCuantos

					End If
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Sets worked days DVIG from a captured or nonzero Cap1. Otherwise it is DiasTrabajados minus
	''' DVAC, so vacation days are not counted twice. With PagoConfianza, a type other than "SA", a
	''' month-end period of 15 or more days and more than 15 worked days, the base is capped at 15.
	''' Example: 20 worked and 3 vacation days give 12. Any negative result is floored at 0.
	''' </summary>
	Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			With mCONCEPTOS
				If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
					.Item("DVIG").Total = .Item("DVIG").Cap1
				Else
					If gPARAMS02.PagoConfianza Then
						If mTRABAJADOR.TipoTrabajador.Trim <> "SA" And mPERIODO.IsMesFin Then
							If mPERIODO.Dias >= 15 And mTRABAJADOR.DiasTrabajados > 15 Then
								.Item("DVIG").Total = 15 - .Item("DVAC").Total
							Else
								.Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
							End If
						Else
							.Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
						End If
					Else
						.Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
					End If
				End If
				If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
			End With
		Catch ex As Exception
			MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
		End Try

	End Function

	''' <summary>
	''' Counts absences of types F, I, O, P, R, S and PE between the period cutoff dates into DAUS,
	''' then subtracts them from DVIG with a floor of 0. Each call subtracts again, so it has to run
	''' once and after DVIG is set.
	''' </summary>
	Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Dim mCondicion As String
		Dim mCuantos As Integer = 0
		Try
			With mCONCEPTOS
				Dim mMes As Integer = CInt(mPERIODO.FechaCorteFinal.Month.ToString) - 1
				Dim mAño As Integer = CInt(mPERIODO.FechaCorteFinal.Year.ToString)
				If mMes <= 0 Then
					mMes = 12
					mAño -= 1
				End If
				Dim mFechaCorteInicial As Date = "23/" & mMes & "/" & mAño
				Dim mFechaCorteFinal As Date = "22/" & mPERIODO.FechaCorteFinal.Month.ToString & "/" & mPERIODO.FechaCorteFinal.Year.ToString
				Dim mDiasLaborados As DataTable = mTRABAJADOR.GetAusentismos
				If Not mDiasLaborados Is Nothing Then
					mCondicion = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
					mCuantos = mDiasLaborados.Select(mCondicion).Length
				End If

				.Item("DAUS").Total = 0
				.Item("DAUS").Total = mCuantos
				.Item("DVIG").Total -= .Item("DAUS").Total
				If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
			End With
		Catch ex As Exception
			MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Rounds the net TOTA = PERC − DEDU to a whole unit and stores the cents difference in REDO.
	''' Adding REDO to DEDU keeps PERC − DEDU equal to the rounded net. Example: 1234.56 becomes
	''' 1235, and REDO is −0.44. Math.Round rounds halves to even, so 1234.50 becomes 1234.
	''' </summary>
	Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim mRedondeo As Double
		Try
			With mCONCEPTOS
				.Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
				mRedondeo = Math.Round(.Item("TOTA").Total, 0)
				Dim mRedondeoAcentavos As Double
				mRedondeoAcentavos = .Item("TOTA").Total - mRedondeo
				mRedondeoAcentavos = Math.Round(mRedondeoAcentavos, 2)
				.Item("REDO").Total = mRedondeoAcentavos
				.Item("TOTA").Total = mRedondeo
				.Item("DEDU").Total += .Item("REDO").Total

			End With

		Catch ex As Exception
			MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
		End Try

	End Function

	''' <summary>
	''' Delegates to EXENTOS_INDEMNIZACION_G_. Its errors are shown here and do not stop the
	''' settlement sequence.
	''' </summary>
	Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
		Catch ex As Exception
			MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Runs one settlement in a fixed order. Day counters come first, because the amounts read
	''' DVIG, DVAC, DNOM and DAUS. Perceptions come next, then the gross and taxable totals,
	''' then taxes and deductions, then the final totals. Most called methods catch their own
	''' exceptions, so a failing step leaves its concept as it was and the rest of the sequence
	''' still runs. An error a step passes on (p_01_Sueldo, d_52_Imss) stops the steps that
	''' follow, is shown and is passed on to the caller.
	''' </summary>
	Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)

		Try
			' Day counters run before any amount, because the perceptions below read DVIG, DVAC,
			' DNOM and DAUS.
			c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

			Dim mPagaSabado As Boolean = mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6"

			p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
			p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
			p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			' Overtime runs after the fixed perceptions. It clears 10, 11 and EX10 itself before
			' splitting them.
			p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
			p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
			p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			' p_20A overwrites DVAC with the prorated vacation days and seeds concept 21, so it
			' must precede p_21 and p_45A, which read those values.
			p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
			p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
			p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
			p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			' The bonus uses this year's EX30 from mANUALES to know how much exemption is left.
			p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
			p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
			p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
			p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
			' Runs after 32, 32A, 32B and 33 have their totals for this settlement.
			c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			' 40B is added to PGR1 before p_41C can rewrite its Total.
			p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			' p_42 has to precede p_44 and p_44A, which add this run's 42 to the savings payouts.
			' p_44 also has to precede p_44A, which adds to EX44.
			p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
			p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
			p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
			' p_45 must run before d_53, which mirrors concept 45.
			p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
			p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
			p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
			p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			' Gross perceptions are summed here for the tax steps, and summed again near the end
			' after the provisions.
			c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

			' Closes the taxable total after every method that adds to PGR1 has run.
			c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

			'Impuestos ISR
			fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

			' Whether the subsidy is paid comes from the settlement record.
			d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
			d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
			d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
			d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
			d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

			' The credit deduction and the housing insurance below run only when DVIG is positive.
			' d_66 also needs concept 56 to be nonzero.
			If mCONCEPTOS.Item("DVIG").Total > 0 Then
				d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			End If
			d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
			d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
			d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

			d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			If mCONCEPTOS.Item("DVIG").Total > 0 Then
				d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
			End If
			d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			' Perceptions and deductions are summed again so the final totals include every
			' deduction and provision written above.
			c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
		Catch ex As Exception
			' Unlike the step methods, this handler rethrows after showing the message, so the
			' caller learns the settlement did not finish.
			MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
			Throw
		End Try
	End Sub
#End Region

End Class
