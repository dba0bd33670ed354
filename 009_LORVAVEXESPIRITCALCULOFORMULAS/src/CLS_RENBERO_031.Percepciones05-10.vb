' Computes several payroll income concepts for one employee and writes each concept's total,
' exempt part and taxable part into the concept collection, looked up by code. Each method first
' takes a captured value (Capturado/Cap1). Otherwise it derives the amount from the employee's
' daily wage, the period and the gPARAMS02 parameters. Some methods add to the shared accumulators
' PGR1, PGR2 and EXEN, so each should run once per calculation, and after any concept it reads.
' The overtime method groups time records by week, splits the hours into double and triple, and
' shares a weekly exempt ceiling among doubles, holiday, rest-day and fixed hours in that order.
' Errors are caught in each method and shown in a message box, which can leave the collection
' partly updated.
Imports Minetra_Logic.LORVAVEX.ESPIRIT
Imports Minetra_Logic.LORVAVEX.ESPIRIT.DATOS
Partial Public Class CLS_RENBERO_031
	Implements I_FORMULARIO


#Region "Conceptos"


	''' <summary>
	''' Pays days still owed from the previous period: concept DPEND holds the day count and concept
	''' 05 the amount, which is the day count times SueldoDiario. A captured DPEND count wins over a
	''' captured 05 amount. Days are derived from dates only when neither is captured and Operacion
	''' is "N".
	''' </summary>
	Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
		Try
			With mCONCEPTOS
				' Both totals start at zero, so the concept ends with no amount when no branch
				' applies, for example a captured value of 0 or a movement date outside the
				' previous period.
				.Item("DPEND").Total = 0
				.Item("05").Total = 0
				If .Item("DPEND").Capturado = True Then

					If .Item("DPEND").Cap1 <> 0 Then
						.Item("DPEND").Total = .Item("DPEND").Cap1
						.Item("05").Cap1 = .Item("DPEND").Total
						.Item("05").Total = (.Item("DPEND").Total * mTRABAJADOR.SueldoDiario)
					End If
				ElseIf .Item("05").Capturado = True Then
					If .Item("05").Cap1 <> 0 Then
						' Here Cap1 is taken as the amount itself, not a day count, and 05's Cap1
						' is left as entered.
						.Item("05").Total = .Item("05").Cap1
					End If
				Else
					If Operacion.Trim() = "N" Then
						' Derived days apply only when nothing was paid in the previous period and
						' the last movement is "A" or "R" dated inside that period. The ElseIf
						' below uses the hire date instead when there is no last movement.
						If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
							If (mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt) Then
								' DayOfYear counts whole calendar days: a movement on the 10th
								' with the period starting on the 16th gives 6 days, which is 1800
								' at a SueldoDiario of 300. A date after the period start gives a
								' negative count, which is clamped to 0.
								.Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, CDate(mTRABAJADOR.FechaUltimoMov), mPERIODO.FechaInicial)
								If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
								.Item("05").Cap1 = .Item("DPEND").Total
								.Item("05").Total = (.Item("DPEND").Total * mTRABAJADOR.SueldoDiario)
							End If
						ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim() = "" Then
							If (mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt) Then
								.Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, CDate(mTRABAJADOR.FechaIngreso), mPERIODO.FechaInicial)
								If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
								.Item("05").Cap1 = .Item("DPEND").Total
								.Item("05").Total = (.Item("DPEND").Total * mTRABAJADOR.SueldoDiario)
							End If
						End If
					End If

				End If

				' Concept 05 is always fully taxable, whichever branch set its total.
				.Item("05").Exento = 0
				.Item("05").Gravado = (.Item("05").Total - .Item("05").Exento)
			End With
		Catch ex As Exception
			MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' When captured, the total is Cap1; otherwise the concept keeps whatever total it already has.
	''' The whole amount is exempt and none of it is taxable.
	''' </summary>
	Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			With mCONCEPTOS
				If .Item("06").Capturado = True Then
					.Item("06").Total = .Item("06").Cap1
				End If
				.Item("06").Exento = .Item("06").Total
				.Item("06").Gravado = 0
			End With
		Catch ex As Exception
			MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Takes the captured amount if there is one and otherwise keeps the existing total. It treats
	''' the amount as fully taxable and adds it to the PGR1 accumulator.
	''' </summary>
	Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			With mCONCEPTOS
				If .Item("07").Capturado = True Then
					.Item("07").Total = .Item("07").Cap1
				End If
				' PGR1 is added to and never reset here, so calling this twice in one calculation
				' counts the amount twice.
				.Item("PGR1").Total += .Item("07").Total
				.Item("07").Exento = 0
				.Item("07").Gravado = (.Item("07").Total - .Item("07").Exento)
			End With
		Catch ex As Exception
			MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Works like p_07_CompensacionRET, for concept 08: the captured or existing total is fully
	''' taxable and is added to PGR1.
	''' </summary>
	Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			With mCONCEPTOS
				If .Item("08").Capturado = True Then
					.Item("08").Total = .Item("08").Cap1
				End If
				.Item("PGR1").Total += .Item("08").Total
				.Item("08").Exento = 0
				.Item("08").Gravado = (.Item("08").Total - .Item("08").Exento)
			End With
		Catch ex As Exception
			MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Concept 08A is a base of 16 daily UMA or minimum-wage units less the current total of
	''' concept 31, so concept 31 must be calculated first. A captured Cap1 replaces the
	''' calculation.
	''' </summary>
	Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			With mCONCEPTOS
				.Item("08A").Total = 0
				mTRABAJADOR.LoadKardexBasico()

				If .Item("08A").Capturado = True Then
					.Item("08A").Total = .Item("08A").Cap1
				Else

					' AplicaUma must be exactly "SI" to use the UMA. Example: a daily value of 100
					' gives a base of 1600, and a concept 31 total of 1200 leaves 400.
					Dim umaDiario As Double = CDbl(IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 16
					' When concept 31 is zero, the total stays at the zero set above rather than
					' taking the full base.
					If .Item("31").Total <> 0 Then
						.Item("08A").Total = umaDiario - .Item("31").Total
					End If

				End If

				' The amount, whether captured or derived, goes to PGR2 rather than PGR1 and is
				' all taxable.
				.Item("PGR2").Total += .Item("08A").Total
				.Item("08A").Exento = 0
				.Item("08A").Gravado = (.Item("08A").Total - .Item("08A").Exento)

			End With
		Catch ex As Exception
			MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Prices overtime, holiday and rest-day work week by week. Time records are first merged per
	''' week. Each week that is not truncated then gets a fresh exempt ceiling, which double hours,
	''' holiday pay, rest-day pay and fixed hours use up in that order. Triple hours are always
	''' taxable.
	''' </summary>
	Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
		Try

			' With no time records, nothing is reset or calculated.
			If (mCONCEPTOSHrs IsNot Nothing) Then

				With mPERIODO
					With mCONCEPTOS
						' Only the totals of 10, EX10 and 11 are reset. The Cap1 values, concept
						' 10's Exento, and concepts 17, 18, 10C, EX17 and EX18 are only added to
						' below, so their starting values carry into the results.
						.Item("10").Total = 0
						.Item("EX10").Total = 0
						.Item("11").Total = 0

						Dim mMONTO_Exedente_P = CDbl(0)
						Dim mSEMANACollection As New CLS_TIEMPoEXTRA_COLLECTION

						Dim sem1 As Integer = 0
						Dim sem As Integer = 0
						Dim xASSEMANA As CLS_TIEMPoEXTRA
						For Each mCONCEPTOHRS As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
							sem1 += 1
							' Merging assumes that records of the same week are adjacent. A new
							' week number starts a new aggregate keyed by the week as text, while
							' a repeat of the previous record's week is looked up by that key and
							' added to.
							If mCONCEPTOHRS.Semana <> sem Then
								xASSEMANA = New CLS_TIEMPoEXTRA
								xASSEMANA.ClaveConcepto = mCONCEPTOHRS.Semana.ToString
							Else
								xASSEMANA = mSEMANACollection.Item(mCONCEPTOHRS.Semana.ToString)
							End If


							xASSEMANA.DescansoActuales += mCONCEPTOHRS.DescansoActuales
							xASSEMANA.DescansoAnteriores += mCONCEPTOHRS.DescansoAnteriores
							xASSEMANA.DescansoTotal += mCONCEPTOHRS.DescansoTotal
							xASSEMANA.FestivoActual += mCONCEPTOHRS.FestivoActual
							xASSEMANA.FestivoAnteriores += mCONCEPTOHRS.FestivoAnteriores
							xASSEMANA.FestivoTotal += mCONCEPTOHRS.FestivoTotal
							xASSEMANA.HorasExtraActuales += mCONCEPTOHRS.HorasExtraActuales
							xASSEMANA.HorasExtraAnteriores += mCONCEPTOHRS.HorasExtraAnteriores
							xASSEMANA.HorasExtraTotales += mCONCEPTOHRS.HorasExtraTotales
							xASSEMANA.HorasExtra_fijas += mCONCEPTOHRS.HorasExtra_fijas
							' A week counts as truncated if any of its records is.
							xASSEMANA.IsSemanaTrunca = xASSEMANA.IsSemanaTrunca Or mCONCEPTOHRS.IsSemanaTrunca
							xASSEMANA.ClavePeriodo = mCONCEPTOHRS.ClavePeriodo
							xASSEMANA.Semana = mCONCEPTOHRS.Semana

							' Only a newly started aggregate is added; repeats update the one
							' already in the collection.
							If mCONCEPTOHRS.Semana <> sem Then mSEMANACollection.Add(xASSEMANA)
							sem = mCONCEPTOHRS.Semana
						Next

						sem = 0


						Dim horasDobles_05_ As Double()
						Dim horasTriples_11_ As Double()
						Dim festivos_17_ As Double()
						Dim descanso_18_ As Double()
						Dim HorasFijas10C_ As Double()

						' Concept 10's Exento_UMA chooses whether the UMA or the minimum wage is
						' the daily unit for the weekly ceiling that all the exempt amounts below
						' share.
						Dim mEXENTO_UMA As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
						For Each mTIEMPOEX As CLS_TIEMPoEXTRA In mSEMANACollection
							' Categories starting with "Q" use a multiplier of 10 instead of 5, so
							' at a daily unit of 100 the ceiling is 1000 instead of 500. Because
							' it is declared inside the loop, the ceiling starts anew for each
							' week.
							Dim mHRSxD_DBL As Integer = IIf(Mid$(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
							Dim mMONTO_DOBLES As Double = mEXENTO_UMA * mHRSxD_DBL


							Dim xTotalGravableDobles = CDbl(0)
							Dim nMONTOEX As Double


							' mMONTO_Exedente_P holds the exempt amount already used in the week
							' and is passed to the helpers as AcumEx. It is cleared when the week
							' differs from the last one processed.
							If mTIEMPOEX.Semana <> sem Then mMONTO_Exedente_P = 0
							xTotalGravableDobles = sem1
							Dim mHRSxD_TRI As Integer = IIf(Mid$(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)
							' The first 9 hours (18 for "Q") are doubles and the rest are triples:
							' 12 hours in a non-"Q" category give 9 doubles and 3 triples.
							mTIEMPOEX.HorasExtraDobles += IIf(mTIEMPOEX.HorasExtraActuales >= mHRSxD_TRI, mHRSxD_TRI, mTIEMPOEX.HorasExtraActuales)


							mTIEMPOEX.HorasExtraTriples += IIf(mTIEMPOEX.HorasExtraActuales >= mHRSxD_TRI, mTIEMPOEX.HorasExtraActuales - (mHRSxD_TRI), 0)


							' Truncated weeks are skipped entirely, so they add no pay or
							' exemption here.
							If mTIEMPOEX.IsSemanaTrunca = False Then
								horasDobles_05_ = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mTIEMPOEX.HorasExtraDobles, 0, xTotalGravableDobles, mMONTO_Exedente_P, .Item("10").Exento_UMA)
								.Item("10").Cap1 += mTIEMPOEX.HorasExtraDobles
								.Item("10").Total += horasDobles_05_(0)
								mMONTO_Exedente_P += horasDobles_05_(3)
								nMONTOEX = horasDobles_05_(1)
								' If the week's exempt part reaches the remaining ceiling, only
								' the ceiling is exempt and nothing is left for holiday, rest-day
								' or fixed-hour pay. Otherwise the exempt part is taken, the
								' taxable part goes to PGR1, and the ceiling shrinks by the exempt
								' part, floored at 0.
								If (nMONTOEX >= mMONTO_DOBLES) Then
									.Item("EX10").Total += mMONTO_DOBLES
									.Item("10").Exento += mMONTO_DOBLES
									.Item("10").Gravado = .Item("10").Total - .Item("10").Exento
									mMONTO_DOBLES = 0
								Else
									.Item("EX10").Total += horasDobles_05_(1)
									.Item("PGR1").Total += horasDobles_05_(2)
									.Item("10").Exento += horasDobles_05_(1)
									.Item("10").Gravado = .Item("10").Total - .Item("10").Exento
									mMONTO_DOBLES -= horasDobles_05_(1)
									mMONTO_DOBLES = IIf(mMONTO_DOBLES <= 0, 0, mMONTO_DOBLES)
								End If

								' Triple hours are all taxable, and their taxable amount goes to
								' PGR1.
								horasTriples_11_ = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mTIEMPOEX.HorasExtraTriples)
								.Item("11").Cap1 += mTIEMPOEX.HorasExtraTriples
								.Item("11").Total += horasTriples_11_(0)
								.Item("PGR1").Total += horasTriples_11_(2)
								.Item("11").Exento = 0
								.Item("11").Gravado = .Item("11").Total - .Item("11").Exento


								' Elements 0, 1 and 3 of the SUB_FESTIVO_ result are used as the
								' total, the exempt part and the addition to the week's running
								' exempt amount.
								festivos_17_ = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mTIEMPOEX.FestivoActual, 0, xTotalGravableDobles, mMONTO_Exedente_P, .Item("17").Exento_UMA)
								.Item("17").Cap1 += mTIEMPOEX.FestivoActual
								.Item("17").Total += festivos_17_(0)
								mMONTO_Exedente_P += festivos_17_(3)
								nMONTOEX = festivos_17_(1)
								'exento gravado
								If nMONTOEX >= mMONTO_DOBLES Or ((mMONTO_DOBLES > 0) And .Item("17").Total <> 0 And (mTIEMPOEX.FestivoActual > 0)) Then

									' While any limit is left, the exempt part of the holiday pay
									' is taken up to that limit, which is reduced by what is
									' used.
									If (mMONTO_DOBLES > 0) Then

										Dim nEX17 As Double = Math.Min(festivos_17_(1), mMONTO_DOBLES)
										.Item("EX17").Total += nEX17
										.Item("17").Exento += nEX17
										.Item("17").Gravado = .Item("17").Total - .Item("17").Exento
										mMONTO_DOBLES -= nEX17

									ElseIf .Item("17").Total <> 0 And (nMONTOEX > 0) Then

										.Item("EX17").Total += CDbl(0)
										.Item("17").Exento += CDbl(0)
										.Item("17").Gravado = .Item("17").Total - .Item("17").Exento
										mMONTO_DOBLES = 0

									End If
									'gravado o exento
								ElseIf (nMONTOEX <> 0) Then

									.Item("EX17").Total += nMONTOEX
									.Item("17").Exento += nMONTOEX
									.Item("17").Gravado = .Item("17").Total - .Item("17").Exento
									mMONTO_DOBLES -= nMONTOEX
									mMONTO_DOBLES = IIf(mMONTO_DOBLES <= 0, 0, mMONTO_DOBLES)

								ElseIf (.Item("17").Total <> 0) And (nMONTOEX > 0) Then

									.Item("EX17").Total += CDbl(0)
									.Item("17").Exento += CDbl(0)
									.Item("17").Gravado = .Item("17").Total - .Item("17").Exento
									mMONTO_DOBLES = 0

								End If
								' Rest-day pay gets what is left of the ceiling. It takes the
								' whole remainder when its amount reaches it, and its exempt part
								' when it stays below. Once the ceiling is used up it gets
								' nothing, and the ceiling is set to 0.
								descanso_18_ = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mTIEMPOEX.DescansoActuales, 0, xTotalGravableDobles, mMONTO_Exedente_P, .Item("18").Exento_UMA)
								.Item("18").Cap1 += mTIEMPOEX.DescansoActuales
								.Item("18").Total += descanso_18_(0)
								mMONTO_Exedente_P += descanso_18_(3)
								' The comparison uses element 3 of the SUB_DESCANSO_ result, while
								' the partial branch adds element 1.
								nMONTOEX = descanso_18_(3)
								If nMONTOEX >= mMONTO_DOBLES And (mMONTO_DOBLES > 0) Then

									.Item("EX18").Total += mMONTO_DOBLES
									.Item("18").Exento += mMONTO_DOBLES
									.Item("18").Gravado = .Item("18").Total - .Item("18").Exento
									mMONTO_DOBLES = 0


								ElseIf (nMONTOEX > 0 And mMONTO_DOBLES > 0 And nMONTOEX < mMONTO_DOBLES) Then

									.Item("EX18").Total += descanso_18_(1)
									.Item("18").Exento += descanso_18_(1)
									.Item("18").Gravado = .Item("18").Total - .Item("18").Exento
									mMONTO_DOBLES -= descanso_18_(1)
									mMONTO_DOBLES = IIf(mMONTO_DOBLES <= 0, 0, mMONTO_DOBLES)


								ElseIf (.Item("18").Total <> 0) And (nMONTOEX >= 0) Then

									.Item("EX18").Total += CDbl(0)
									.Item("18").Exento += CDbl(0)
									.Item("18").Gravado = .Item("18").Total - .Item("18").Exento
									mMONTO_DOBLES = 0

								End If
								' Fixed hours follow the same three cases against the remaining
								' ceiling, and their exempt part is reported in EX10 together with
								' the doubles.
								HorasFijas10C_ = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, mTIEMPOEX.HorasExtra_fijas, 0, xTotalGravableDobles, mMONTO_Exedente_P, .Item("10C").Exento_UMA)
								.Item("10C").Cap1 += mTIEMPOEX.HorasExtra_fijas
								.Item("10C").Total += HorasFijas10C_(0)
								' Here element 1, the exempt part, feeds mMONTO_Exedente_P,
								' whereas for the other helpers element 3 is used.
								mMONTO_Exedente_P += HorasFijas10C_(1)
								nMONTOEX = HorasFijas10C_(1)

								If nMONTOEX >= mMONTO_DOBLES And (mMONTO_DOBLES > 0) Then

									.Item("EX10").Total += mMONTO_DOBLES
									.Item("10C").Exento += mMONTO_DOBLES
									.Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
									mMONTO_DOBLES = 0


								ElseIf (nMONTOEX > 0 And mMONTO_DOBLES > 0 And nMONTOEX < mMONTO_DOBLES) Then

									.Item("EX10").Total += HorasFijas10C_(1)
									.Item("10C").Exento += HorasFijas10C_(1)
									.Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
									mMONTO_DOBLES -= HorasFijas10C_(1)
									mMONTO_DOBLES = IIf(mMONTO_DOBLES <= 0, 0, mMONTO_DOBLES)


								ElseIf (.Item("10C").Total <> 0) And (nMONTOEX >= 0) Then

									.Item("EX10").Total += CDbl(0)
									.Item("10C").Exento += CDbl(0)
									.Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
									mMONTO_DOBLES = 0

								End If

								sem = mTIEMPOEX.Semana
							End If
						Next


						' EXEN is added to, not set, so each call adds the exempt totals again.
						.Item("EXEN").Total += .Item("EX10").Total
						.Item("EXEN").Total += .Item("EX17").Total
						.Item("EXEN").Total += .Item("EX18").Total


					End With
				End With

			End If
		Catch ex As Exception
			MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
		End Try
	End Function

#End Region

#Region "AUXILIARES"

	''' <summary>
	''' Returns four elements: element 0 is the pay at SueldoDiario / 8 * 3 per hour, element 2
	''' repeats it as the taxable part, and elements 1 and 3 stay zero. For example, 3 hours at a
	''' SueldoDiario of 800 give 900. Zero or negative hours give all zeros.
	''' </summary>
	Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
		Dim Total_GVFI_EX(3) As Double
		Try
			With mTRABAJADOR

				' horas triples
				If Horas > 0 Then
					Total_GVFI_EX(0) = ((.SueldoDiario / 8) * 3) * Horas
					Total_GVFI_EX(2) = Total_GVFI_EX(0)
					Total_GVFI_EX(2) = Total_GVFI_EX(0)
				End If

				Return Total_GVFI_EX
			End With
		Catch ex As Exception
			MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Returns five elements: 0 is the pay at twice the hourly wage (SueldoDiario / 8), 1 the
	''' exempt part, 2 the taxable part, and 3 the week's exempt amount after this call.
	''' MontoAnterior and nExentos are not read. Zero or negative hours give all zeros.
	''' </summary>
	Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
																  ByVal mPERIODO As CLS_PERIODO,
																  ByVal Horas As Double, ByVal MontoAnterior As Double,
																  ByVal nExentos As Integer,
																  ByVal AcumEx As Double,
																  ByVal ExentoUMA As Boolean) As Double()
		Dim Total_ExDo_(4) As Double
		Try

			With mTRABAJADOR
				With mPERIODO
					If Horas > 0 Then

						Dim VC_EXENTO As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
						Dim aMUL As Double = IIf(Mid$(.Categoria, 1, 1) = "Q", 10, 5)
						Dim MONTO_EXENTO As Double = (VC_EXENTO * aMUL)
						Total_ExDo_(0) = ((mTRABAJADOR.SueldoDiario / 8) * 2) * Horas

						' Wages at or below the minimum make the whole amount exempt and leave the
						' taxable part at 0.
						If (mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf) Then
							Total_ExDo_(1) = Total_ExDo_(0)
							Total_ExDo_(3) = Total_ExDo_(0)
						Else

							' Above the minimum, half the pay is exempt, up to the ceiling.
							' Example: a SueldoDiario of 800 and 9 hours give 1800; half is 900,
							' so with a ceiling of 500, 500 is exempt and 1300 taxable.
							If Total_ExDo_(0) / 2 <= MONTO_EXENTO Then
								Total_ExDo_(1) = Total_ExDo_(0) / 2
								Total_ExDo_(2) = Total_ExDo_(0) / 2
								Total_ExDo_(3) = Total_ExDo_(0) / 2
							Else
								Total_ExDo_(1) = MONTO_EXENTO
								Total_ExDo_(2) = Total_ExDo_(0) - MONTO_EXENTO
								Total_ExDo_(3) = MONTO_EXENTO
							End If

						End If

						' The exempt part is cut to whatever the ceiling leaves after AcumEx,
						' never below 0, and element 3 stops at the ceiling. The taxable part is
						' not raised by the cut. With an AcumEx of 300 and an exempt part of 500,
						' only 200 stays exempt.
						If AcumEx + Total_ExDo_(3) > MONTO_EXENTO Then
							Total_ExDo_(1) = MONTO_EXENTO - AcumEx
							If Total_ExDo_(1) < 0 Then
								Total_ExDo_(1) = 0
							End If
							Total_ExDo_(3) = MONTO_EXENTO
						Else
							Total_ExDo_(3) = AcumEx + Total_ExDo_(3)

						End If

					End If 'HORAS Mayor a cero/"0"/
				End With
				Return Total_ExDo_
			End With

		Catch ex As Exception
			MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Splits the pay like SUB_HORAS_EXTRAS_DOBLES_P_, but with the hourly wage taken as
	''' SueldoDiario / 7. The exempt part is not checked against AcumEx, so element 3 is just this
	''' call's exempt amount.
	''' </summary>
	Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
																  ByVal mPERIODO As CLS_PERIODO,
																  ByVal Horas As Double, ByVal MontoAnterior As Double,
																  ByVal nExentos As Integer,
																  ByVal AcumEx As Double,
																  ByVal ExentoUMA As Boolean) As Double()
		Try
			Dim Total_ExDo_(4) As Double
			With mTRABAJADOR
				If Horas > 0 Then

					Dim Total_GVEX As Double
					Dim VC_EXENTO As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
					Dim MONTO_EXENTO As Double = VC_EXENTO * IIf(Mid$(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
					'I)****************************** Regresa "Gravado y Exento" de las Horas "Dobles"
					Total_GVEX = ((.SueldoDiario / 7) * 2) * Horas
					Total_ExDo_(0) = Total_GVEX
					If (.SueldoDiario <= gPARAMS02.SalarioMinimoDf) Then
						Total_ExDo_(1) = Total_GVEX
						Total_ExDo_(3) = Total_GVEX
					Else
						If Total_GVEX / 2 <= MONTO_EXENTO Then
							Total_ExDo_(1) = Total_GVEX / 2
							Total_ExDo_(2) = Total_GVEX / 2
							Total_ExDo_(3) = Total_GVEX / 2
						Else
							Total_ExDo_(1) = MONTO_EXENTO
							Total_ExDo_(2) = Total_GVEX - MONTO_EXENTO
							Total_ExDo_(3) = MONTO_EXENTO
						End If
					End If

				End If 'HORAS Mayor a cero/"0"/
				Return Total_ExDo_
			End With
		Catch ex As Exception
			MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
		End Try
	End Function

#End Region


End Class
