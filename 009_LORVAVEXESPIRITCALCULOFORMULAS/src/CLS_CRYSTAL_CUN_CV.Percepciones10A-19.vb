' Works out the amount, exempt part and taxed part of one run of pay concepts, each keyed by a
' code in a concept collection, using the worker's daily salary, captured values (Cap1, Cap2,
' Cap3) and a daily base chosen from gPARAMS02 as either UMA_Diario or SalarioMinimoDf. Most
' methods write Total, Exento and Gravado on their own item and add into shared accumulator items
' such as PGR1, EX10 and EXEN, so each should run once per calculation. Order matters where one
' concept reads another: the 10C calculation reads the exempt amounts of 10, 17 and 18, so those
' must already be set. The two private helpers return arrays instead of writing to the collection.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.CALCULO
Imports ESPIRIT
Imports CLASES.MOD_PRESTACIONES
Partial Public Class CLS_CRYSTAL_CUN_CV
	Implements I_FORMULARIO

#Region "  FUNCIONES ESPECIALES PARA HORAS Y DESCANSOS	"

	''' <summary>
	''' Splits double-paid rest days into full pay, exempt and taxed parts. The exempt cap is base
	''' times 5 times nExentos, and AcumEx is exempt already used. Slot 3 of the result carries the
	''' running exempt total forward. When Dias is zero or less, every slot is returned as 0. If an
	''' exception occurs, a message is shown and the function returns Nothing.
	''' </summary>
	Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
									  ByVal mPERIODO As CLS_PERIODO,
									  ByVal Dias As Double,
									  ByVal MontoAnterior As Double,
									  ByVal nExentos As Double,
									  ByVal AcumEx As Double,
									  ByVal ExentoUMA As Boolean) As Double()
		Try
			Dim RESULTADO(4) As Double
			' RESULTADO(0)= SALARIO COMPLETO
			' RESULTADO(1) = EXENTO
			' RESULTADO(2) = GRAVADO

			With mTRABAJADOR
				If Dias > 0 Then
					Dim sVariable As Double = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


					Dim nNuevoMonto As Double = sVariable * 5 * nExentos


					' Pay is doubled. Example: SueldoDiario 500 and Dias 1 give 1000. With a base
					' of 200 and nExentos 1, the cap is 1000, so the half of 500 fits under the
					' cap and is exempt.
					RESULTADO(0) = .SueldoDiario * 2 * Dias

					' When the daily salary is at or below the base, the whole amount is exempt
					' and slot 2 keeps its initial 0.
					If .SueldoDiario <= sVariable Then
						RESULTADO(1) = RESULTADO(0)
						RESULTADO(3) = RESULTADO(0)

					ElseIf (RESULTADO(0) / 2) <= nNuevoMonto Then
						RESULTADO(1) = (RESULTADO(0) / 2)
						RESULTADO(2) = (RESULTADO(0) / 2)
						RESULTADO(3) = (RESULTADO(0) / 2)
					Else
						RESULTADO(1) = nNuevoMonto
						RESULTADO(2) = RESULTADO(0) - nNuevoMonto
						RESULTADO(3) = nNuevoMonto
					End If

					''******************************
					''Validacion de excenteos
					If AcumEx + RESULTADO(3) > nNuevoMonto Then
						RESULTADO(1) = nNuevoMonto - AcumEx
						If RESULTADO(1) < 0 Then
							RESULTADO(1) = 0
						End If
						RESULTADO(3) = nNuevoMonto
					Else
						RESULTADO(3) = AcumEx + RESULTADO(3)
					End If

				End If

			End With
			Return RESULTADO
		Catch exc As Exception
			MessageBox.Show("SUB_DESCANSO_ : " & exc.Message)
		End Try
	End Function

	''' <summary>
	''' Same split as SUB_DESCANSO_, except the caller's nExentos is ignored and replaced by Dias
	''' rounded up to a whole number.
	''' </summary>
	Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
									  ByVal mPERIODO As CLS_PERIODO,
									  ByVal Dias As Double,
									  ByVal MontoAnterior As Double,
									  ByVal nExentos As Double,
									  ByVal AcumEx As Double,
									  ByVal ExentoUMA As Boolean) As Double()
		Try
			Dim RESULTADO(4) As Double
			' RESULTADO(0)= SALARIO COMPLETO
			' RESULTADO(1) = EXENTO
			' RESULTADO(2) = GRAVADO

			With mTRABAJADOR
				If Dias > 0 Then
					Dim sVariable As Double = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
					' A fractional day counts as a full day: Dias 2.5 gives 3, and Dias 2 stays 2.
					' The cap then becomes base times 5 times 3.
					nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))

					Dim nNuevoMonto As Double = sVariable * 5 * nExentos


					RESULTADO(0) = .SueldoDiario * 2 * Dias

					If .SueldoDiario <= sVariable Then
						RESULTADO(1) = RESULTADO(0)
						RESULTADO(3) = RESULTADO(0)

					ElseIf (RESULTADO(0) / 2) <= nNuevoMonto Then
						RESULTADO(1) = (RESULTADO(0) / 2)
						RESULTADO(2) = (RESULTADO(0) / 2)
						RESULTADO(3) = (RESULTADO(0) / 2)
					Else
						RESULTADO(1) = nNuevoMonto
						RESULTADO(2) = RESULTADO(0) - nNuevoMonto
						RESULTADO(3) = nNuevoMonto
					End If

					''******************************
					''Validacion de excenteos
					If AcumEx + RESULTADO(3) > nNuevoMonto Then
						RESULTADO(1) = nNuevoMonto - AcumEx
						If RESULTADO(1) < 0 Then
							RESULTADO(1) = 0
						End If
						RESULTADO(3) = nNuevoMonto
					Else
						RESULTADO(3) = AcumEx + RESULTADO(3)
					End If

				End If

			End With
			Return RESULTADO
		Catch exc As Exception
			MessageBox.Show("SUB_FESTIVO_ : " & exc.Message)
		End Try
	End Function

#End Region

	''' <summary>
	''' The total comes from Cap1 only when captured; otherwise the Total already on the item is
	''' kept. The whole amount is taxed and added to PGR1.
	''' </summary>
	Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc,
										 ByVal mPERIODO As CLS_PERIODO,
										 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
										 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
										 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
										 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			With mCONCEPTOS
				If .Item("10A").Capturado Then
					.Item("10A").Total = .Item("10A").Cap1
				End If
				.Item("PGR1").Total += .Item("10A").Total

				.Item("10A").Exento = 0
				.Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
			End With
		Catch exc As Exception
			MessageBox.Show("p_10A_HorasDobles : " & exc.Message)
		End Try
	End Function

	''' <summary>
	''' Converts captured units into pay as Cap1 times one seventh of the daily salary, doubled.
	''' Example: Cap1 3 and SueldoDiario 700 give 600. The exempt part is half of that, up to base
	''' times 5.
	''' </summary>
	Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
												  ByVal mPERIODO As CLS_PERIODO,
												  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
												  ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
		Try

			With mCONCEPTOS
				If .Item("10C").Capturado Then
					.Item("10C").Total = .Item("10C").Cap1 * (mTRABAJADOR.SueldoDiario / 7) * 2
					.Item("10C").Exento = 0
					.Item("10C").Gravado = 0

					Dim sVariable As Double = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
					Dim sVar As Double = sVariable * 5

					If .Item("10C").Total <> 0 Then
						If mTRABAJADOR.SueldoDiario <= sVariable Then
							.Item("10C").Exento = .Item("10C").Total
							.Item("10C").Gravado = 0
						Else
							If (.Item("10C").Total / 2) <= sVar Then
								.Item("10C").Exento = .Item("10C").Total / 2
								.Item("10C").Gravado = .Item("10C").Total / 2
							Else
								.Item("10C").Exento = sVar
								.Item("10C").Gravado = .Item("10C").Total - sVar
							End If
							' Exempt amounts from concepts 10, 17 and 18 are read here, so they
							' must be computed before this method runs.
							Dim sTotEx As Double = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento

							If sTotEx > sVar Then
								' This branch runs only when sTotEx already exceeds sVar, so the
								' difference is negative. It is clamped to 0 and the whole amount
								' becomes taxed.
								.Item("10C").Exento = sVar - sTotEx
								If .Item("10C").Exento < 0 Then .Item("10C").Exento = 0
								.Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
							End If
						End If
						' The exempt amount is added to both exempt accumulators, including when
						' the salary is at or below the base.
						.Item("EX10").Total += .Item("10C").Exento
						.Item("EXEN").Total += .Item("10C").Exento
					End If
				End If
			End With

		Catch exc As Exception
			MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & exc.Message)
		End Try
	End Function

	''' <summary>
	''' A captured Cap1 replaces Total; otherwise the existing Total stands. Everything is taxed and
	''' added to PGR1.
	''' </summary>
	Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
										 ByVal mPERIODO As CLS_PERIODO,
										 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try

			With mCONCEPTOS
				If .Item("12").Capturado Then
					.Item("12").Total = .Item("12").Cap1
				End If
				.Item("PGR1").Total += .Item("12").Total

				.Item("12").Exento = 0
				.Item("12").Gravado = .Item("12").Total - .Item("12").Exento
			End With

		Catch exc As Exception
			MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & exc.Message)
		End Try
	End Function

	''' <summary>
	''' Computes the amount only for the listed company codes. For any other company, Total is reset
	''' to 0 and Exento and Gravado are left unchanged.
	''' </summary>
	Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
														 ByVal mPERIODO As CLS_PERIODO,
														 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
														 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
														 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
														 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

		Dim sVariable As Double
		Dim sVar As Double
		Dim iDiasParaCalcularOrdinario As Double
		Dim nTotal As Double
		Dim DiasAdicionales As Double = 0
		Dim DiasCapturasAusentismo As Double = 0
		Dim Suma As Boolean = False

		Try
			With mCONCEPTOS ' Se vuelve objeto la coleccion de conceptos

				sVariable = IIf(.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

				nTotal = 0
				' Total is cleared before anything else, so an early Exit Function below leaves it
				' at 0.
				.Item("13").Total = nTotal

				If mTRABAJADOR.ClaveCompania.Trim = "001" Or mTRABAJADOR.ClaveCompania.Trim = "002" Or mTRABAJADOR.ClaveCompania.Trim = "003" Or mTRABAJADOR.ClaveCompania.Trim = "004" Or mTRABAJADOR.ClaveCompania.Trim = "005" Then

					' A nonzero Cap1 is taken as the amount. Otherwise, Cap3 equal to 1 (or the
					' item not being captured) triggers the formula, and anything else yields 0.
					If mCONCEPTOS("13").Capturado Then
						If mCONCEPTOS("13").Cap1 <> 0 Then
							mCONCEPTOS("13").Total = mCONCEPTOS("13").Cap1
							nTotal = mCONCEPTOS("13").Total
						ElseIf mCONCEPTOS("13").Cap3 = 1 Then
							Suma = True
						Else
							nTotal = 0
							mCONCEPTOS("13").Total = nTotal
						End If
					Else
						Suma = True
					End If

					If Suma Then
						' Looks up the worker's row in gdtDATOsEXTRAS, doubling single quotes so
						' the key is valid inside the filter literal. A missing row or a null
						' COMP_EJECUTIVA counts as False, so nothing is calculated.
						Dim drDatos() As DataRow = MOD_TABLAS.gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
						Dim bCompEjecutiva As Boolean = False
						If drDatos.Length > 0 Then
							bCompEjecutiva = CBool(IIf(Not IsDBNull(drDatos(0)("COMP_EJECUTIVA")), drDatos(0)("COMP_EJECUTIVA"), False))
						End If

						If bCompEjecutiva Then
							' InStr returns a nonzero position on a match, which converts to True.
							' The match is plain substring containment in the configured lists.
							If InStr(gPARAMS02.NoPagaFondoDepto, mTRABAJADOR.ClaveDepartamento.Trim) Then
								Exit Function
							End If
							If InStr(gPARAMS02.NoPagaFondoPuesto, mTRABAJADOR.ClavePuesto.Trim) Then
								Exit Function
							End If

							iDiasParaCalcularOrdinario = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total
							DiasAdicionales = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPEND").Total
							DiasCapturasAusentismo = .Item("DAUS").Total
							' The effective day count is DVIG + DVAC + DIASC + DPEND - DAUS, plus
							' DIASO on the next line, and it is floored at 0 below.
							iDiasParaCalcularOrdinario = .Item("DVIG").Total + DiasAdicionales - DiasCapturasAusentismo
							iDiasParaCalcularOrdinario += .Item("DIASO").Total
							If iDiasParaCalcularOrdinario <= 0 Then
								iDiasParaCalcularOrdinario = 0
							End If

							' Reduces to base times 1.3 times days, while the amount is the salary
							' times 0.13 times days, so the cap applies when the salary exceeds
							' ten times the base. Example: base 100, salary 1500 and 15 days give
							' 2925, which is capped at 1950.
							sVar = sVariable * 10 * 30 * 0.13 / 30 * iDiasParaCalcularOrdinario
							nTotal = mTRABAJADOR.SueldoDiario * 0.13 * iDiasParaCalcularOrdinario

							If nTotal > sVar Then
								nTotal = sVar
							End If
							' The computed amount is also stored in Cap2.
							.Item("13").Cap2 = nTotal
							.Item("13").Total = nTotal
						End If
					End If

					.Item("13").Exento = 0
					.Item("13").Gravado = nTotal
				End If

			End With

		Catch exc As Exception
			MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & exc.Message)
		End Try
	End Function

	''' <summary>
	''' Same pattern as concept 12: a captured Cap1 replaces Total, the full amount is taxed and
	''' added to PGR1.
	''' </summary>
	Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
										 ByVal mPERIODO As CLS_PERIODO,
										 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try

			With mCONCEPTOS
				If .Item("13A").Capturado Then
					.Item("13A").Total = .Item("13A").Cap1
				End If
				.Item("PGR1").Total += .Item("13A").Total

				.Item("13A").Exento = 0
				.Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
			End With

		Catch exc As Exception
			MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & exc.Message)
		End Try
	End Function

	''' <summary>
	''' Cap1 overrides Total whenever it is nonzero, regardless of Capturado. Everything is taxed
	''' and added to PGR1.
	''' </summary>
	Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
										 ByVal mPERIODO As CLS_PERIODO,
										 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try

			With mCONCEPTOS
				If .Item("14").Cap1 <> 0 Then
					.Item("14").Total = .Item("14").Cap1
				End If
				.Item("PGR1").Total += .Item("14").Total

				.Item("14").Exento = 0
				.Item("14").Gravado = .Item("14").Total - .Item("14").Exento
			End With

		Catch exc As Exception
			MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & exc.Message)
		End Try
	End Function

	''' <summary>
	''' Total is Cap1 days times twice the daily salary, plus the fixed amount in Cap2, and all of
	''' it is taxed. The Capturado branches give the same result, because a captured zero Cap1
	''' yields 0 either way. This concept is not added to PGR1.
	''' </summary>
	Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
										 ByVal mPERIODO As CLS_PERIODO,
										 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

		Try
			With mCONCEPTOS
				If .Item("15").Capturado Then
					If .Item("15").Cap1 <> 0 Then
						.Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
					Else
						.Item("15").Total = 0
					End If
				Else
					.Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
				End If

				.Item("15").Total += .Item("15").Cap2
				.Item("15").Exento = 0
				.Item("15").Gravado = .Item("15").Total - .Item("15").Exento

			End With
		Catch exc As Exception
			MessageBox.Show("p_15_TURNOS_DOBLES_() : " & exc.Message)
		End Try
	End Function

	''' <summary>
	''' When captured, Total is Cap1 days times the daily salary, or Cap2 as a direct amount when
	''' Cap1 is 0. When not captured, the prior Total is kept. The whole amount is exempt.
	''' </summary>
	Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
										 ByVal mPERIODO As CLS_PERIODO,
										 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

		Try
			With mCONCEPTOS
				If .Item("16").Capturado Then
					If .Item("16").Cap1 <> 0 Then
						.Item("16").Total = .Item("16").Cap1 * (mTRABAJADOR.SueldoDiario)
					Else
						.Item("16").Total = .Item("16").Cap2
					End If
				End If

				.Item("16").Exento = .Item("16").Total
				.Item("16").Gravado = 0

			End With
		Catch exc As Exception
			MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & exc.Message)
		End Try
	End Function
	''' <summary>
	''' A captured Cap1 replaces Total and Cap2 is always added on top. The full amount is taxed and
	''' added to PGR1.
	''' </summary>
	Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
													   ByVal mPERIODO As CLS_PERIODO,
													   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

		Try
			With mCONCEPTOS
				If .Item("16A").Capturado Then
					.Item("16A").Total = .Item("16A").Cap1
				End If
				.Item("16A").Total += .Item("16A").Cap2
				.Item("PGR1").Total += .Item("16A").Total


				.Item("16A").Exento = 0
				.Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
			End With
		Catch exc As Exception
			MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & exc.Message)
		End Try
	End Function
	''' <summary>
	''' Same rule as concept 16A: a captured Cap1 replaces Total, Cap2 is added, and everything is
	''' taxed and accumulated into PGR1.
	''' </summary>
	Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
														ByVal mPERIODO As CLS_PERIODO,
														ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				If .Item("16B").Capturado Then
					.Item("16B").Total = .Item("16B").Cap1
				End If
				.Item("16B").Total += .Item("16B").Cap2
				.Item("PGR1").Total += .Item("16B").Total


				.Item("16B").Exento = 0
				.Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
			End With
		Catch exc As Exception
			MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & exc.Message)
		End Try
	End Function

	''' <summary>
	''' Same rule as concept 16A: a captured Cap1 replaces Total, Cap2 is added, and everything is
	''' taxed and accumulated into PGR1.
	''' </summary>
	Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
													ByVal mPERIODO As CLS_PERIODO,
													ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				If .Item("17B").Capturado Then
					.Item("17B").Total = .Item("17B").Cap1
				End If
				.Item("17B").Total += .Item("17B").Cap2
				.Item("PGR1").Total += .Item("17B").Total


				.Item("17B").Exento = 0
				.Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
			End With
		Catch exc As Exception
			MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & exc.Message)
		End Try
	End Function

	''' <summary>
	''' Total is always recomputed as Cap1 days at double salary plus Cap2, whether or not the item
	''' is captured.
	''' </summary>
	Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
										 ByVal mPERIODO As CLS_PERIODO,
										 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try

			With mCONCEPTOS
				Dim sVariable As Double = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
				.Item("17").Total = (.Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("17").Cap2
				.Item("PGR1").Total += .Item("17").Total


				.Item("17").Exento = 0
				' Fewer than 2 days caps the exempt half at base times 5; 2 or more days raise the
				' cap to base times 10. Example: Cap1 1, salary 600 and base 100 give a total of
				' 1200 and an exempt part of 500.
				If .Item("17").Cap1 < 2 Then
					If ((.Item("17").Total) / 2) > (sVariable * 5) Then
						.Item("17").Exento = sVariable * 5
					Else
						.Item("17").Exento = .Item("17").Total / 2
					End If
				Else
					If ((.Item("17").Total) / 2) > (sVariable * 10) Then
						.Item("17").Exento = sVariable * 10
					Else
						.Item("17").Exento = .Item("17").Total / 2
					End If
				End If
				' EX17 is assigned rather than added to, so only the latest exempt amount is kept.
				' That value is later read by the concept 10C calculation.
				.Item("EX17").Total = .Item("17").Exento
				.Item("17").Gravado = .Item("17").Total - .Item("17").Exento
			End With


		Catch exc As Exception
			MessageBox.Show("p_17_DESCANSO_ : " & exc.Message)
		End Try
	End Function

	''' <summary>
	''' Same formula as concept 17, applied to item 18. Its exempt amount is stored in EX18 and is
	''' also read by the concept 10C calculation.
	''' </summary>
	Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
										ByVal mPERIODO As CLS_PERIODO,
										ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try

			With mCONCEPTOS
				Dim sVariable As Double = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
				.Item("18").Total = (.Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("18").Cap2
				.Item("PGR1").Total += .Item("18").Total


				.Item("18").Exento = 0
				If .Item("18").Cap1 < 2 Then
					If ((.Item("18").Total) / 2) > (sVariable * 5) Then
						.Item("18").Exento = sVariable * 5
					Else
						.Item("18").Exento = .Item("18").Total / 2
					End If
				Else
					If ((.Item("18").Total) / 2) > (sVariable * 10) Then
						.Item("18").Exento = sVariable * 10
					Else
						.Item("18").Exento = .Item("18").Total / 2
					End If
				End If
				.Item("EX18").Total = .Item("18").Exento
				.Item("18").Gravado = .Item("18").Total - .Item("18").Exento
			End With


		Catch exc As Exception
			MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & exc.Message)
		End Try
	End Function
	''' <summary>
	''' Nothing is done unless there is a Cap1 or Cap2 value or the item is captured. When present,
	''' Cap2 takes priority over Cap1 and skips the exclusion checks.
	''' </summary>
	Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
										  ByVal mPERIODO As CLS_PERIODO,
										  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				If .Item("19").Cap1 = 0 And .Item("19").Cap2 = 0 And Not .Item("19").Capturado Then
					Exit Function
				End If
				Dim sVariable As Double
				If .Item("19").Cap2 <> 0 Then
					' The day count times the salary times PrimaDominical gives the amount.
					' Example: a rate of 0.25 with 2 days at 400 gives 200. With a base of 100,
					' the cap of 200 is not exceeded, so all 200 is exempt.
					.Item("19").Total = (.Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical)
					sVariable = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

					If .Item("19").Total > (sVariable * .Item("19").Cap2) Then
						.Item("EX19").Total = sVariable * .Item("19").Cap2
						.Item("19").Exento = sVariable * .Item("19").Cap2
						.Item("19").Gravado = .Item("19").Total - .Item("19").Exento
					Else
						.Item("EX19").Total = .Item("19").Total
						.Item("19").Exento = .Item("19").Total
						.Item("19").Gravado = .Item("19").Total - .Item("19").Exento
					End If
				ElseIf .Item("19").Cap1 <> 0 Then


					' The key is wrapped in commas, so the configured lists must carry leading and
					' trailing commas for their first and last entries to match. On a match,
					' Capturado is cleared and the prior Total and Exento are left unchanged.
					If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then .Item("19").Capturado = False : Exit Function
					If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then .Item("19").Capturado = False : Exit Function
					If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then .Item("19").Capturado = False : Exit Function

					' Workers with Sunday as either rest day are excluded in the same way.
					If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then .Item("19").Capturado = False : Exit Function
					.Item("19").Total = (.Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical)

					sVariable = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

					If .Item("19").Total > (sVariable * .Item("19").Cap1) Then
						.Item("EX19").Total = sVariable * .Item("19").Cap1
						.Item("19").Exento = sVariable * .Item("19").Cap1
						.Item("19").Gravado = .Item("19").Total - .Item("19").Exento
					Else
						.Item("EX19").Total = .Item("19").Total
						.Item("19").Exento = .Item("19").Total
						.Item("19").Gravado = .Item("19").Total - .Item("19").Exento
					End If

				End If
			End With
		Catch exc As Exception
			MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & exc.Message)
		End Try
	End Function
End Class
