' Computes a group of payroll earning concepts on a shared concept collection keyed by code
' strings. Each method reads captured input (Capturado, Cap1), writes a concept's Total, Exento
' and Gravado, and adds to summary rows such as PGR1, PGR2 and EXEN. The overtime method merges
' time-extra rows by week. For each week it calls private helpers that return Double arrays: index
' 0 is the amount, 1 the exempt part, 2 the taxable part and 3 a running exempt sum. A weekly
' exempt budget is used up in a fixed order: double hours, holiday, rest day, then fixed hours.
' Errors are shown in a MessageBox and not rethrown, so the calculation goes on with whatever
' values were already written.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.NOMINAS
Imports LORVAVEX.ESPIRIT.MODELOS.CALCULO.NOMINAS
Imports LORVAVEX.ESPIRIT.MODELOS.INCIDENCIAS
Imports LORVAVEX.ESPIRIT.MODELOS.PERSONAL
Imports LORVAVEX.ESPIRIT.SERVICIOS.CALCULO.NOMINA.Funciones

Partial Public Class CLS_TORLERA
	Implements I_FORMULARIO
	''' <summary>
	''' Pending days are paid at the worker's daily salary. The day count is kept on DPEND and
	''' copied into concept 05's Cap1.
	''' </summary>
	Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			With mCONCEPTOS
				' Resetting DPEND first means an uncaptured or zero capture leaves it at 0 instead
				' of keeping an earlier value.
				.Item("DPEND").Total = 0
				If .Item("DPEND").Capturado AndAlso .Item("DPEND").Cap1 <> 0 Then
					.Item("DPEND").Total = .Item("DPEND").Cap1
					.Item("05").Cap1 = .Item("DPEND").Total
					' Example: 3 pending days at a SueldoDiario of 400 give a Total of 1200.
					.Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
				End If
				' This runs whether or not DPEND was captured, so when there is no capture,
				' concept 05's existing Total is still added to PGR1.
				.Item("PGR1").Total += .Item("05").Total
				.Item("05").Exento = 0
				' With Exento forced to 0, the whole Total is taxable.
				.Item("05").Gravado = .Item("05").Total - .Item("05").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_05_DIAS_PENDIENTES_() : " + ex.Message)
		End Try
	End Function
	''' <summary>
	''' A captured amount replaces Total. Otherwise the existing Total is kept.
	''' </summary>
	Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			With mCONCEPTOS
				If .Item("06").Capturado Then
					.Item("06").Total = .Item("06").Cap1
				End If
				' The whole amount is exempt, and unlike the neighbouring concepts it is not added
				' to PGR1.
				.Item("06").Exento = .Item("06").Total
				.Item("06").Gravado = 0
			End With
		Catch ex As Exception
			MessageBox.Show("p_06_RembolsoInfonavit : " + ex.Message)
		End Try
	End Function
	''' <summary>
	''' Same pattern as concept 08: the captured amount, if any, becomes Total, is added to PGR1 and
	''' is fully taxable.
	''' </summary>
	Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			With mCONCEPTOS
				If .Item("07").Capturado Then
					.Item("07").Total = .Item("07").Cap1
				End If
				.Item("PGR1").Total += .Item("07").Total
				.Item("07").Exento = 0
				.Item("07").Gravado = .Item("07").Total - .Item("07").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_07_CompensacionRET : " + ex.Message)
		End Try
	End Function
	''' <summary>
	''' Same pattern as concept 07, applied to concept 08.
	''' </summary>
	Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			With mCONCEPTOS
				If .Item("08").Capturado Then
					.Item("08").Total = .Item("08").Cap1
				End If
				.Item("PGR1").Total += .Item("08").Total
				.Item("08").Exento = 0
				.Item("08").Gravado = .Item("08").Total - .Item("08").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_08_CompensacionEXT : " + ex.Message)
		End Try
	End Function
	''' <summary>
	''' A captured amount wins. Otherwise the result is 16 daily base units minus concept 31's Total
	''' as it stands when this runs. The result goes to PGR2, not PGR1.
	''' </summary>
	Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Dim sdi As Double
		Try
			With mCONCEPTOS
				With mTRABAJADOR
					mCONCEPTOS.Item("08A").Total = 0
					.LoadKardexBasico()
					If mCONCEPTOS.Item("08A").Capturado Then
						mCONCEPTOS.Item("08A").Total = mCONCEPTOS.Item("08A").Cap1
					Else
						' Example: with AplicaUma "SI" and a UMA_Diario of 100, sdi is 1600. If
						' concept 31 totals 1200, 08A becomes 400.
						sdi = CDbl(IIf(mCONCEPTOS.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 16
						' When concept 31 is zero, 08A stays at the 0 set above. The difference is
						' not bounded below.
						If mCONCEPTOS.Item("31").Total <> 0 Then
							mCONCEPTOS.Item("08A").Total = sdi - mCONCEPTOS.Item("31").Total
						End If
					End If
				End With
				.Item("PGR2").Total += .Item("08A").Total
				.Item("08A").Exento = 0
				.Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_08A_CompensacionCCT : " + ex.Message)
		End Try
	End Function
	''' <summary>
	''' Does nothing when the time-extra collection is Nothing. The totals of 10, EX10 and 11 are
	''' reset here. 17, 18, 10C, EX17 and EX18 are not, so they build on the values they already
	''' hold.
	''' </summary>
	Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
		If mCONCEPTOSHrs IsNot Nothing Then
			Try
				With mPERIODO
					With mCONCEPTOS
						.Item("10").Total = 0
						.Item("EX10").Total = 0
						.Item("11").Total = 0
						Dim TotalValesDespensa As Double = 0

						Dim toHs As CLS_TIEMPoEXTRA
						Dim tdHs As New CLS_TIEMPoEXTRA_COLLECTION

						' nIndex ends as the count of all raw rows, not per week, and is later
						' passed to every helper as its exemption count.
						Dim nIndex As Integer = 0
						Dim idsemana As Integer
						For Each cHs As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
							nIndex += 1
							' Merging happens only between consecutive rows with the same Semana.
							' idsemana starts at 0, so the first row with a non-zero week opens a
							' new entry.
							If (cHs.Semana <> idsemana) Then
								toHs = New CLS_TIEMPoEXTRA
								toHs.ClaveConcepto = cHs.Semana.ToString
							Else
								toHs = tdHs(cHs.Semana.ToString)
							End If
							toHs.DescansoActuales += cHs.DescansoActuales
							toHs.DescansoAnteriores += cHs.DescansoAnteriores
							toHs.DescansoTotal += cHs.DescansoTotal

							toHs.FestivoActual += cHs.FestivoActual
							toHs.FestivoAnteriores += cHs.FestivoAnteriores
							toHs.FestivoTotal += cHs.FestivoTotal

							toHs.HorasExtraActuales += cHs.HorasExtraActuales
							toHs.HorasExtraAnteriores += cHs.HorasExtraAnteriores
							toHs.HorasExtraTotales += cHs.HorasExtraTotales

							toHs.HorasExtra_fijas += cHs.HorasExtra_fijas
							' A merged week counts as truncated if any of its rows is.
							toHs.IsSemanaTrunca = toHs.IsSemanaTrunca Or cHs.IsSemanaTrunca

							toHs.ClavePeriodo = cHs.ClavePeriodo
							toHs.Semana = cHs.Semana

							' The entry is added only on the week's first row. Later rows change
							' the same object after looking it up by its week key.
							If (cHs.Semana <> idsemana) Then tdHs.Add(toHs)
							idsemana = cHs.Semana
						Next
						Dim arrFijas() As Double
						Dim arrDobles() As Double
						Dim arrTriples() As Double
						Dim arrDescanso() As Double
						Dim arrFestivo() As Double
						idsemana = 0
						Dim sdi As Double, NumExentos As Integer
						Dim IncXSem As Double, Total As Double, ValDes As Double

						sdi = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
						For Each cHs As CLS_TIEMPoEXTRA In tdHs
							' The exempt budget restarts for each merged week. Example: a base of
							' 100 in a "Q" category gives 1000, otherwise 500.
							NumExentos = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
							ValDes = sdi * NumExentos
							If cHs.Semana <> idsemana Then
								TotalValesDespensa = 0
							End If
							IncXSem = nIndex
							' NumExentos is reused as an hour threshold. Example: non-"Q" with 12
							' hours gives 9 double and 3 triple hours.
							NumExentos = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)

							cHs.HorasExtraDobles += IIf(cHs.HorasExtraActuales >= NumExentos, NumExentos, cHs.HorasExtraActuales)
							cHs.HorasExtraTriples += IIf(cHs.HorasExtraActuales >= NumExentos, cHs.HorasExtraActuales - NumExentos, 0)
							' Truncated weeks are skipped entirely, so none of these concepts get
							' pay or exemption for them.
							If Not cHs.IsSemanaTrunca Then
								arrDobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, cHs.HorasExtraDobles, 0, IncXSem, TotalValesDespensa, .Item("10").Exento_UMA)
								.Item("10").Cap1 += cHs.HorasExtraDobles
								.Item("10").Total += arrDobles(0)
								TotalValesDespensa += arrDobles(3)
								Total = arrDobles(1)
								' If the exempt part of the doubles reaches the remaining budget,
								' only the budget is exempted and the budget closes. Otherwise the
								' whole exempt part is used and the budget shrinks by it.
								If Total >= ValDes Then
									.Item("EX10").Total += ValDes
									.Item("10").Exento += ValDes
									.Item("10").Gravado = .Item("10").Total - .Item("10").Exento
									ValDes = 0
								Else
									.Item("EX10").Total += arrDobles(1)
									' PGR1 gets the taxable part of the doubles only in this
									' branch.
									.Item("PGR1").Total += arrDobles(2)
									.Item("10").Exento += arrDobles(1)
									.Item("10").Gravado = .Item("10").Total - .Item("10").Exento
									ValDes -= arrDobles(1)
									ValDes = IIf(ValDes <= 0, 0, ValDes)
								End If


								' Triple hours are fully taxable, so 11's Exento stays 0 and the
								' whole amount goes to PGR1.
								arrTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, cHs.HorasExtraTriples)
								.Item("11").Cap1 += cHs.HorasExtraTriples
								.Item("11").Total += arrTriples(0)
								.Item("PGR1").Total += arrTriples(2)
								.Item("11").Exento = 0
								.Item("11").Gravado = .Item("11").Total - .Item("11").Exento

								arrFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, cHs.FestivoActual, 0, IncXSem, TotalValesDespensa, .Item("17").Exento_UMA)
								.Item("17").Cap1 += cHs.FestivoActual
								.Item("17").Total += arrFestivo(0)
								TotalValesDespensa += arrFestivo(3)
								Total = arrFestivo(1)
								If Total >= ValDes Then
									If ValDes > 0 Then
										.Item("EX17").Total += ValDes
										.Item("17").Exento += ValDes
										.Item("17").Gravado = .Item("17").Total - .Item("17").Exento
										ValDes = 0
									ElseIf (.Item("17").Total <> 0) Then
										.Item("EX17").Total += 0
										.Item("17").Exento += 0
										.Item("17").Gravado = .Item("17").Total - .Item("17").Exento
										ValDes = 0
									End If


								ElseIf Total <> 0 Then
									.Item("EX17").Total += Total
									.Item("17").Exento += Total
									.Item("17").Gravado = .Item("17").Total - .Item("17").Exento
									ValDes -= Total
									ValDes = IIf(ValDes <= 0, 0, ValDes)
								ElseIf Not (.Item("17").Total = 0) And Total > 0 Then
									.Item("EX17").Total += 0
									.Item("17").Exento += 0
									.Item("17").Gravado = .Item("17").Total - .Item("17").Exento
									ValDes = 0
								End If

								arrDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, cHs.DescansoActuales, 0, IncXSem, TotalValesDespensa, .Item("18").Exento_UMA)
								.Item("18").Cap1 += cHs.DescansoActuales
								.Item("18").Total += arrDescanso(0)
								TotalValesDespensa += arrDescanso(3)
								Total = arrDescanso(1)
								' Rest-day pay gets exemption only while budget remains, and never
								' more than the remaining budget.
								If Total >= ValDes And ValDes > 0 Then
									.Item("EX18").Total += ValDes
									.Item("18").Exento += ValDes
									.Item("18").Gravado = .Item("18").Total - .Item("18").Exento
									ValDes = 0
								ElseIf Total > 0 And ValDes > 0 And Total < ValDes Then
									.Item("EX18").Total += arrDescanso(1)
									.Item("18").Exento += arrDescanso(1)
									.Item("18").Gravado = .Item("18").Total - .Item("18").Exento
									ValDes -= arrDescanso(1)
									ValDes = IIf(ValDes <= 0, 0, ValDes)
								ElseIf Not (.Item("18").Total = 0) And Total >= 0 Then
									.Item("EX18").Total += 0
									.Item("18").Exento += 0
									.Item("18").Gravado = .Item("18").Total - .Item("18").Exento
									ValDes = 0
								End If

								arrFijas = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, cHs.HorasExtra_fijas, 0, IncXSem, TotalValesDespensa, .Item("10C").Exento_UMA)
								.Item("10C").Cap1 += cHs.HorasExtra_fijas
								.Item("10C").Total += arrFijas(0)
								' Unlike the other helpers, the running sum here takes index 1,
								' the exempt part.
								TotalValesDespensa += arrFijas(1)
								Total = arrFijas(1)
								If Total >= ValDes And ValDes > 0 Then
									' Fixed-hour exemptions are added to EX10 alongside the
									' double-hour exemptions, not to a separate total.
									.Item("EX10").Total += ValDes
									.Item("10C").Exento += ValDes
									.Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
									ValDes = 0
								ElseIf Total > 0 And ValDes > 0 And Total < ValDes Then
									.Item("EX10").Total += arrFijas(1)
									.Item("10C").Exento += arrFijas(1)
									.Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
									ValDes -= arrDescanso(1)
									ValDes = IIf(ValDes <= 0, 0, ValDes)
								ElseIf Not (.Item("10C").Total = 0) And Total >= 0 Then
									.Item("EX10").Total += 0
									.Item("10C").Exento += 0
									.Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
									ValDes = 0
								End If
								idsemana = cHs.Semana

							End If
						Next

						' Exempt totals from concepts 10, 17 and 18 are rolled into EXEN after
						' every week has been processed.
						.Item("EXEN").Total += .Item("EX10").Total
						.Item("EXEN").Total += .Item("EX17").Total
						.Item("EXEN").Total += .Item("EX18").Total
					End With
				End With
			Catch ex As Exception
				MessageBox.Show("p_10_HORAS_EXTRAS_ : " + ex.Message)
			End Try
		End If

	End Function
	''' <summary>
	''' Pays Horas at three times the hourly rate, with the daily salary divided by 8. Example: 400
	''' daily and 2 hours gives 300, placed at index 0 and as fully taxable at index 2. Zero or
	''' negative hours return all zeros.
	''' </summary>
	Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
		Dim ArrRet(3) As Double
		Try
			With mTRABAJADOR
				If Horas > 0 Then 'SI TRABAJO HORAS EXTAS
					ArrRet(0) = (.SueldoDiario / 8) * 3 * Horas
					ArrRet(2) = ArrRet(0)
					ArrRet(2) = ArrRet(0)
				End If
			End With
			' If an exception is caught, the function ends without a Return and gives back
			' Nothing.
			Return ArrRet
		Catch ex As Exception
			MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " + ex.Message)
		End Try
	End Function
	''' <summary>
	''' Pays double hours and splits them into exempt and taxable parts, with the cap (tgrav) set by
	''' the period category. AcumEx carries exemption already granted so that the total stays within
	''' the cap.
	''' </summary>
	Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
		Dim ArrRet(4) As Double
		Dim tgrav As Double ' TOPE GRAVADO
		Try
			With mTRABAJADOR
				With mPERIODO
					If Horas > 0 Then 'SI TRABAJO HORAS EXTAS
						Dim T As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
						Dim Tx As Double = IIf(Mid(.Categoria, 1, 1) = "Q", 10, 5)
						' Example: a base of 100 gives a cap of 500 for non-"Q" categories and
						' 1000 for "Q".
						tgrav = T * Tx
						ArrRet(0) = (mTRABAJADOR.SueldoDiario / 8) * 2 * Horas
						' Workers at or below the minimum daily wage get the whole amount as
						' exempt, leaving the taxable part at 0 unless the cap check below
						' applies.
						If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
							ArrRet(1) = ArrRet(0)
							ArrRet(3) = ArrRet(0)
						Else
							' Example: 500 daily and 6 hours give 750. Half, 375, is within a cap
							' of 500, so 375 is exempt and 375 taxable.
							If ArrRet(0) / 2 <= tgrav Then
								ArrRet(1) = ArrRet(0) / 2
								ArrRet(2) = ArrRet(0) / 2
								ArrRet(3) = ArrRet(0) / 2
							Else
								ArrRet(1) = tgrav
								ArrRet(2) = ArrRet(0) - tgrav
								ArrRet(3) = tgrav
							End If
						End If
						' Continuing the example: with AcumEx 200, 200 plus 375 exceeds 500, so
						' only 300 is exempt, 450 is taxable, and the running sum is held at 500.
						If (AcumEx + ArrRet(3)) > tgrav Then
							ArrRet(1) = tgrav - AcumEx
							If ArrRet(1) < 0 Then ArrRet(1) = 0
							ArrRet(2) = ArrRet(0) - ArrRet(1)
							ArrRet(3) = tgrav
						Else
							ArrRet(3) = AcumEx + ArrRet(3)
						End If
					End If
				End With
			End With
			Return ArrRet
		Catch ex As Exception
			MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " + ex.Message)
		End Try
	End Function
	''' <summary>
	''' Fixed hours use the daily salary divided by 7. Half the amount is exempt up to a cap of five
	''' base units, and there is no AcumEx adjustment.
	''' </summary>
	Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
		Dim ArrRet(4) As Double
		Try
			With mTRABAJADOR
				If Horas > 0 Then 'SI TRABAJO HORAS
					Dim T As Double = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5

					' Example: 350 daily and 3 hours give 300. Half, 150, is within a cap of 500,
					' so 150 is exempt.
					ArrRet(0) = (.SueldoDiario / 7) * 2 * Horas
					If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
						ArrRet(1) = ArrRet(0)
						ArrRet(3) = ArrRet(0)
					Else
						If ArrRet(0) / 2 <= T Then
							ArrRet(1) = ArrRet(0) / 2
							ArrRet(2) = ArrRet(0) / 2
							ArrRet(3) = ArrRet(0) / 2
						Else
							ArrRet(1) = T
							ArrRet(2) = ArrRet(0) - T
							ArrRet(3) = T
						End If
					End If
				End If
			End With
			Return ArrRet
		Catch ex As Exception
			MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " + ex.Message)
		End Try
	End Function


	''' <summary>
	''' Rest days are paid at twice the daily salary, with the same half-exempt split as the
	''' overtime helpers.
	''' </summary>
	Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
		Dim ArrRet(4) As Double
		Try
			With mTRABAJADOR
				If Dias > 0 Then 'SI TRABAJO HORAS EXTAS
					' The cap grows with nExentos. Example: a base of 100 and nExentos 2 give
					' 1000, so 1 day at 400 (800) splits into 400 exempt and 400 taxable.
					Dim T As Double = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * nExentos
					ArrRet(0) = (.SueldoDiario * 2) * Dias
					If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
						ArrRet(1) = ArrRet(0)
						ArrRet(3) = ArrRet(0)
					Else
						If ArrRet(0) / 2 <= T Then
							ArrRet(1) = ArrRet(0) / 2
							ArrRet(2) = ArrRet(0) / 2
							ArrRet(3) = ArrRet(0) / 2
						Else
							ArrRet(1) = T
							ArrRet(2) = ArrRet(0) - T
							ArrRet(3) = T
						End If
					End If
					' As in the double-hours helper, exemption already counted in AcumEx lowers
					' what this call may exempt, never below 0.
					If (AcumEx + ArrRet(3)) > T Then
						ArrRet(1) = T - AcumEx
						If ArrRet(1) < 0 Then ArrRet(1) = 0
						ArrRet(2) = ArrRet(0) - ArrRet(1)
						ArrRet(3) = T
					Else
						ArrRet(3) = AcumEx + ArrRet(3)
					End If
				End If
			End With
			Return ArrRet
		Catch ex As Exception
			MessageBox.Show("SUB_DESCANSO_ : " + ex.Message)
		End Try
	End Function

End Class
