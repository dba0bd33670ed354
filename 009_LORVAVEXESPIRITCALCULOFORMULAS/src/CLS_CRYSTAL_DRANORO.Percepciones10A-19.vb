' Computes payroll amounts for concepts 10A through 19 on a shared concept collection. Each method
' fills a concept's Total from captured values (Capturado, Cap1, Cap2, Cap3) or from the worker's
' daily salary, then splits it into Exento and Gravado. Many methods add their Total into the PGR1
' entry, and some write exempt amounts into EX10, EXEN, EX17, EX18 or EX19, so the collection
' carries state between calls and running a method twice adds its Total to PGR1 twice. Exempt caps
' use gPARAMS02, choosing UMA_Diario or SalarioMinimoDf per concept, and p_10C reads the exempt
' values of concepts 10, 17 and 18, so those must be computed before it. Errors are shown in a
' message box instead of being thrown.
Imports LORVAVEX.ESPIRIT.CONEXION
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_TABLAS.gdtSALDOS_FALTAS
Imports LORVAVEX.ESPIRIT.CLS_DATAROWEXTENSIONS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports ConsoftLogic.Utilidades
Imports ConsoftCore
Partial Public Class CLS_CRYSTAL_DRANORO
	Implements I_FORMULARIO
	''' <summary>
	''' Splits double pay for worked rest days into a five-slot array: 0 holds the gross amount, 1
	''' the exempt part, 2 the taxed part, 3 the running exempt total including AcumEx, and slot 4
	''' is never written. When Dias is zero or less, all slots stay zero. When an exception is
	''' caught, the result is Nothing, so callers indexing the array will fail.
	''' </summary>
	Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

		Try
			Dim TopeExentoPorDia As Double
			Dim DESCANSO(4) As Double

			With mTRABAJADOR
				If Dias > 0 Then

					' The cap is five times the chosen daily base times nExentos. For example, a
					' base of 200 with nExentos 1 gives 1000.
					TopeExentoPorDia = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * nExentos
					' Gross is double the daily salary per day. For example, a salary of 300 over
					' 2 days gives 1200.
					DESCANSO(0) = .SueldoDiario * 2 * Dias

					' At or below the daily minimum wage, the whole gross amount is exempt and the
					' taxed slot stays 0. Above it, half is exempt up to the cap. With gross 1200
					' and cap 1000, half is 600, so 600 is exempt and 600 is taxed.
					If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
						DESCANSO(1) = DESCANSO(0)
						DESCANSO(3) = DESCANSO(0)
					Else
						If (DESCANSO(0) / 2) <= TopeExentoPorDia Then
							DESCANSO(1) = DESCANSO(0) / 2
							DESCANSO(2) = DESCANSO(0) / 2
							DESCANSO(3) = DESCANSO(0) / 2
						Else
							DESCANSO(1) = TopeExentoPorDia
							DESCANSO(2) = DESCANSO(0) - TopeExentoPorDia
							DESCANSO(3) = TopeExentoPorDia
						End If
					End If
					' Caps the exemption against what has already been exempted. With AcumEx 500
					' and 600 exempt now, 1100 is over the 1000 cap, so only 500 stays exempt and
					' the running total becomes 1000. Slot 2 is not recomputed here.
					If (AcumEx + DESCANSO(3)) > TopeExentoPorDia Then
						DESCANSO(1) = TopeExentoPorDia - AcumEx
						If DESCANSO(1) < 0 Then DESCANSO(1) = 0
						DESCANSO(3) = TopeExentoPorDia
					Else
						DESCANSO(3) = AcumEx + DESCANSO(3)
					End If

				End If
			End With
			Return DESCANSO

		Catch ex As Exception
			MessageBox.Show("SUB_DESCANSO_ : " + ex.Message)
		End Try
	End Function
	''' <summary>
	''' Same split as SUB_DESCANSO_, except that the nExentos argument is replaced by Dias rounded
	''' up to whole days.
	''' </summary>
	Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
		Try
			Dim TopeExentoPorDia As Double
			Dim FESTIVO(4) As Double

			With mTRABAJADOR
				If Dias > 0 Then

					Dim ExentoAplica As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
					' Rounds a fractional day count up. For example, 2.5 truncates to 2, and the
					' 0.5 remainder is above 0, so the result is 3. A whole 3 stays 3.
					nExentos = IIf((Dias - Decimal.Truncate(Dias)) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
					TopeExentoPorDia = ExentoAplica * 5 * nExentos

					FESTIVO(0) = .SueldoDiario * 2 * Dias
					If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
						FESTIVO(1) = FESTIVO(0)
						FESTIVO(3) = FESTIVO(0)
					Else
						If (FESTIVO(0) / 2) <= TopeExentoPorDia Then
							FESTIVO(1) = FESTIVO(0) / 2
							FESTIVO(2) = FESTIVO(0) / 2
							FESTIVO(3) = FESTIVO(0) / 2
						Else
							FESTIVO(1) = TopeExentoPorDia
							FESTIVO(2) = FESTIVO(0) - TopeExentoPorDia
							FESTIVO(3) = TopeExentoPorDia
						End If
					End If

					If (AcumEx + FESTIVO(3)) > TopeExentoPorDia Then
						FESTIVO(1) = TopeExentoPorDia - AcumEx
						If FESTIVO(1) < 0 Then FESTIVO(1) = 0
						FESTIVO(3) = TopeExentoPorDia
					Else
						FESTIVO(3) = AcumEx + FESTIVO(3)
					End If

				End If
			End With
			Return FESTIVO

		Catch ex As Exception
			MessageBox.Show("SUB_FESTIVO_ : " + ex.Message)
		End Try
	End Function

	''' <summary>
	''' Takes Cap1 as the amount only when captured; otherwise the Total already in the collection
	''' is kept. The amount is added to PGR1 and is fully taxed.
	''' </summary>
	Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

		Try
			With mCONCEPTOS
				If .Item("10A").Capturado Then
					.Item("10A").Total = .Item("10A").Cap1
				End If
				.Item("PGR1").Total += .Item("10A").Total
				.Item("10A").Exento = 0
				.Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
			End With

		Catch ex As Exception
			MessageBox.Show("p_10A_HorasDobles : " + ex.Message)
		End Try
	End Function
	''' <summary>
	''' When captured, the amount is Cap1 times a seventh of the daily salary, doubled. For example,
	''' Cap1 3 with a salary of 350 gives 3 × 50 × 2 = 300. When not captured, nothing in the
	''' collection changes.
	''' </summary>
	Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			With mCONCEPTOS
				If .Item("10C").Capturado Then
					.Item("10C").Total = .Item("10C").Cap1 * (mTRABAJADOR.SueldoDiario / 7) * 2
					.Item("10C").Exento = 0
					.Item("10C").Gravado = 0

					Dim TopeExentoPorDia As Double = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
					' The monthly cap is five times the daily base chosen by AplicaUma.
					Dim TopeExentoPorMes As Double = TopeExentoPorDia * 5    ' 5 x salario mínimo diario
					If .Item("10C").Total <> 0 Then
						' The daily salary is compared with the same base chosen through
						' AplicaUma, not always with the minimum wage.
						If mTRABAJADOR.SueldoDiario <= TopeExentoPorDia Then
							.Item("10C").Exento = .Item("10C").Total
							.Item("10C").Gravado = 0
						Else
							If (.Item("10C").Total / 2) <= TopeExentoPorMes Then
								.Item("10C").Exento = (.Item("10C").Total / 2)
								.Item("10C").Gravado = (.Item("10C").Total / 2)
							Else
								.Item("10C").Exento = TopeExentoPorMes
								.Item("10C").Gravado = (.Item("10C").Total - TopeExentoPorMes)
							End If

							' When the exemptions already given to concepts 10, 17 and 18 exceed
							' the monthly cap, the subtraction is negative and is clamped to 0. As
							' a result, 10C becomes fully taxed.
							Dim TOTAL_EXE_17_18 = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
							If TOTAL_EXE_17_18 > TopeExentoPorMes Then
								.Item("10C").Exento = TopeExentoPorMes - TOTAL_EXE_17_18
								If .Item("10C").Exento < 0 Then .Item("10C").Exento = 0
								.Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
							End If

						End If
						' The exempt amount feeds both EX10 and EXEN, and only when the Total is
						' nonzero.
						.Item("EX10").Total() += .Item("10C").Exento
						.Item("EXEN").Total() += .Item("10C").Exento
					End If
				End If
			End With

		Catch ex As Exception
			MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " + ex.Message)
		End Try
	End Function
	Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				If .Item("12").Capturado Then
					.Item("12").Total = .Item("12").Cap1
				End If
				.Item("PGR1").Total += .Item("12").Total
				.Item("12").Exento = 0
				.Item("12").Gravado = .Item("12").Total - .Item("12").Exento
			End With

		Catch ex As Exception
			MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " + ex.Message)
		End Try
	End Function
	''' <summary>
	''' Only workers in companies 001 to 005 get Exento and Gravado set, while Total is zeroed for
	''' everyone first. A nonzero Cap1 is taken as the amount. Otherwise, Cap3 = 1, or no capture at
	''' all, triggers the computed amount. Any other captured case pays 0. The amount is never added
	''' to PGR1.
	''' </summary>
	Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

		Try
			With mCONCEPTOS
				Dim TopeExentoPorDia As Double = IIf(mCONCEPTOS.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
				Dim DiasPeriodo As Double = mPERIODO.Dias
				Dim DiasAplicar As Double = 0
				Dim TopeExentoPorMes As Double

				mCONCEPTOS.Item("13").Total = DiasAplicar

				If mTRABAJADOR.ClaveCompania.Trim = "001" Or _
				   mTRABAJADOR.ClaveCompania.Trim = "002" Or _
				   mTRABAJADOR.ClaveCompania.Trim = "003" Or _
				   mTRABAJADOR.ClaveCompania.Trim = "004" Or _
				   mTRABAJADOR.ClaveCompania.Trim = "005" Then
					Dim pagar As Boolean = False
					If mCONCEPTOS.Item("13").Capturado Then
						If mCONCEPTOS.Item("13").Cap1 <> 0 Then
							mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
							DiasAplicar = mCONCEPTOS.Item("13").Total
						ElseIf mCONCEPTOS.Item("13").Cap3 = 1 Then
							pagar = True
						Else
							DiasAplicar = 0
							mCONCEPTOS.Item("13").Total = DiasAplicar
						End If
					Else
						pagar = True
					End If

					If pagar = True Then
						' Looks up the worker's row in gdtDATOsEXTRAS, with quotes in the key
						' doubled for the filter expression. A missing row or a DBNull
						' COMP_EJECUTIVA counts as not flagged, and unflagged workers get 0.
						Dim TieneMarcaCompEjec() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
						Dim CteTieneMarcaCompEjec As Boolean = False
						If TieneMarcaCompEjec.Length > 0 Then CteTieneMarcaCompEjec = IIf(IsDBNull(TieneMarcaCompEjec(0)("COMP_EJECUTIVA")) = False, TieneMarcaCompEjec(0)("COMP_EJECUTIVA"), False)
						If CteTieneMarcaCompEjec Then
							' Both lists have spaces removed and are wrapped in commas, so only
							' whole entries match. For example, "10, 20" becomes ",10,20,", which
							' matches department 20 but not 2. A match jumps past the Exento and
							' Gravado assignment.
							If mTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
								GoTo Continuar
							ElseIf mTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
								GoTo Continuar
							Else

								'Determinar Dias Pagar
								Dim DiasVacaciones As Double = mCONCEPTOS.Item("DVIG").Total() + mCONCEPTOS.Item("DVAC").Total() + mCONCEPTOS.Item("SEPD").Total
								Dim DiasDevengados As Double
								DiasDevengados = mCONCEPTOS.Item("DVAC").Total() + mCONCEPTOS.Item("DIASC").Total() + mCONCEPTOS.Item("DPEND").Total
								Dim DiasAusentimos As Double
								Dim DiasPagados As Double

								DiasAusentimos = mCONCEPTOS.Item("DAUS").Total()
								DiasPagados = mCONCEPTOS.Item("DVIG").Total()
								' Paid days are DVIG + DVAC + DIASC + DPEND − DAUS + DIASO,
								' floored at 0.
								DiasPagados = DiasPagados + DiasDevengados - DiasAusentimos

								DiasPagados += mCONCEPTOS.Item("DIASO").Total

								If DiasPagados <= 0 Then
									DiasPagados = 0
								End If

								' The cap simplifies to base × 1.3 × paid days, and the amount is
								' 13% of the daily salary × paid days. With base 100, salary 1200
								' and 15 days, the amount is 2340, the cap is 1950, and 1950 is
								' paid.
								TopeExentoPorMes = (TopeExentoPorDia * 10) * 30 * 0.13 / 30 * DiasPagados
								DiasAplicar = (mTRABAJADOR.SueldoDiario * 0.13 * DiasPagados)

								If DiasAplicar > TopeExentoPorMes Then
									DiasAplicar = TopeExentoPorMes
								End If

								.Item("13").Cap2 = DiasAplicar
								.Item("13").Total = DiasAplicar

							End If
						End If
					End If

					' The whole amount is taxed. When Cap1 was used, DiasAplicar holds that
					' captured amount.
					.Item("13").Exento = 0
					.Item("13").Gravado = DiasAplicar
				End If
			End With

		Catch ex As Exception
			MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " + ex.Message)
		End Try
' Reached by the exclusion jumps and after a caught error. The method always returns Nothing, and
' on a jump, Exento and Gravado keep whatever they held before.
Continuar:
		Return Nothing
	End Function
	''' <summary>
	''' Takes Cap1 as the amount only when captured, adds it to PGR1, and taxes all of it.
	''' </summary>
	Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				If .Item("13A").Capturado Then
					.Item("13A").Total = .Item("13A").Cap1
				End If
				.Item("PGR1").Total += .Item("13A").Total
				.Item("13A").Exento = 0
				.Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " + ex.Message)
		End Try
	End Function
	''' <summary>
	''' Uses a nonzero Cap1 rather than the Capturado flag to decide. A zero Cap1 keeps the prior
	''' Total, which is still added to PGR1.
	''' </summary>
	Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				If .Item("14").Cap1 <> 0 Then
					.Item("14").Total = .Item("14").Cap1
				End If
				.Item("PGR1").Total += .Item("14").Total
				.Item("14").Exento = 0
				.Item("14").Gravado = .Item("14").Total - .Item("14").Exento
			End With

		Catch ex As Exception
			MessageBox.Show("p_14_COMPENSACION_RENTA_ : " + ex.Message)
		End Try
	End Function
	''' <summary>
	''' Cap1 counts days at double the daily salary, and Cap2 is added as a flat amount. For
	''' example, Cap1 1.5 with a salary of 400 gives 1200, and Cap2 100 makes 1300. The result goes
	''' to PGR1 fully taxed.
	''' </summary>
	Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
				.Item("PGR1").Total += .Item("15").Total
				.Item("15").Exento = 0
				.Item("15").Gravado = .Item("15").Total - .Item("15").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_15_TURNOS_DOBLES_() : " + ex.Message)
		End Try
	End Function
	''' <summary>
	''' A nonzero Cap1 counts days at the daily salary; otherwise Cap2 is taken as the amount. The
	''' result is fully exempt and is not added to PGR1. When not captured, the prior Total is
	''' exempted.
	''' </summary>
	Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

		Try
			With mTRABAJADOR
				With mCONCEPTOS
					If .Item("16").Capturado Then
						If .Item("16").Cap1 <> 0 Then
							.Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
						Else
							.Item("16").Total = .Item("16").Cap2
						End If
					End If

					.Item("16").Exento = .Item("16").Total
					.Item("16").Gravado = 0
				End With
			End With

		Catch ex As Exception
			MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " + ex.Message)
		End Try

	End Function
	''' <summary>
	''' Cap2 is added even when the concept is not captured, in which case it accumulates onto the
	''' Total already present.
	''' </summary>
	Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
		Catch ex As Exception
			MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " + ex.Message)
		End Try
	End Function
	''' <summary>
	''' Same as 16A: Cap1 replaces the Total when captured, and Cap2 is always added on top before
	''' summing into PGR1.
	''' </summary>
	Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
		Catch ex As Exception
			MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " + ex.Message)
		End Try
	End Function
	''' <summary>
	''' Same as 16A: Cap1 replaces the Total when captured, and Cap2 is always added on top before
	''' summing into PGR1.
	''' </summary>
	Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
		Catch ex As Exception
			MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " + ex.Message)
		End Try
	End Function
	''' <summary>
	''' Total is the Cap1 days at double the daily salary plus Cap2, and it is computed whether or
	''' not the concept was captured.
	''' </summary>
	Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		'17.- FESTIVO TRABAJADO
		Try
			With mTRABAJADOR
				With mCONCEPTOS
					Dim TopeExentoPorDia As Double = IIf(mCONCEPTOS.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

					.Item("17").Total = (.Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("17").Cap2
					.Item("PGR1").Total += .Item("17").Total
					.Item("17").Exento = 0

					' Half the Total is exempt, capped at 5 × base for fewer than 2 days and at 10
					' × base for 2 or more. With 1 day at 600 and base 100, the Total is 1200, so
					' 500 is exempt and 700 taxed.
					If .Item("17").Cap1 < 2 Then
						If (.Item("17").Total / 2) > (TopeExentoPorDia * 5) Then
							.Item("17").Exento = TopeExentoPorDia * 5
						Else
							.Item("17").Exento = .Item("17").Total / 2
						End If
					Else
						If (.Item("17").Total / 2) > (TopeExentoPorDia * 10) Then
							.Item("17").Exento = TopeExentoPorDia * 10
						Else
							.Item("17").Exento = .Item("17").Total / 2
						End If
					End If

					' EX17 is overwritten rather than accumulated.
					.Item("EX17").Total = .Item("17").Exento
					.Item("17").Gravado = .Item("17").Total - .Item("17").Exento
				End With
			End With

		Catch ex As Exception
			MessageBox.Show("p_17_DESCANSO_ : " + ex.Message)
		End Try
	End Function
	''' <summary>
	''' Same rule as concept 17, applied to concept 18, with its exempt part written into EX18.
	''' p_10C reads concept 18's Exento afterwards.
	''' </summary>
	Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		'18.- DESCANSO TRABAJADO
		Try
			With mTRABAJADOR
				With mCONCEPTOS
					Dim TopeExentoPorDia As Double = IIf(mCONCEPTOS.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

					.Item("18").Total = (.Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("18").Cap2
					.Item("PGR1").Total += .Item("18").Total
					.Item("18").Exento = 0

					If .Item("18").Cap1 < 2 Then
						If (.Item("18").Total / 2) > (TopeExentoPorDia * 5) Then
							.Item("18").Exento = TopeExentoPorDia * 5
						Else
							.Item("18").Exento = .Item("18").Total / 2
						End If
					Else
						If (.Item("18").Total / 2) > (TopeExentoPorDia * 10) Then
							.Item("18").Exento = TopeExentoPorDia * 10
						Else
							.Item("18").Exento = .Item("18").Total / 2
						End If
					End If

					.Item("EX18").Total = .Item("18").Exento
					.Item("18").Gravado = .Item("18").Total - .Item("18").Exento
				End With
			End With

		Catch ex As Exception
			MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " + ex.Message)
		End Try


	End Function
	''' <summary>
	''' A nonzero Cap2 takes precedence and is paid without the exclusion checks. Cap1 is paid only
	''' when the worker is not excluded. When nothing is captured and both values are zero, the
	''' concept is left untouched.
	''' </summary>
	Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		'19.- PRIMA DOMINICAL

		Try
			With mTRABAJADOR
				With mCONCEPTOS
					If .Item("19").Cap1 <> 0 Or _
					   .Item("19").Cap2 <> 0 Or _
					   .Item("19").Capturado Then

						If .Item("19").Cap2 <> 0 Then
							.Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
							Dim TopeExentoPorDia As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
							' Exemption is one daily base per day, and EX19 is overwritten with
							' it. For example, 2 days at 1000 with a premium factor of 0.25 gives
							' 500 against a cap of 200, so 200 is exempt and 300 taxed.
							If .Item("19").Total > (TopeExentoPorDia * .Item("19").Cap2) Then
								.Item("EX19").Total = TopeExentoPorDia * .Item("19").Cap2
								.Item("19").Exento = TopeExentoPorDia * .Item("19").Cap2
								.Item("19").Gravado = .Item("19").Total - .Item("19").Exento
							Else
								.Item("EX19").Total = .Item("19").Total
								.Item("19").Exento = .Item("19").Total
								.Item("19").Gravado = .Item("19").Total - .Item("19").Exento
							End If
						ElseIf .Item("19").Cap1 <> 0 Then
							' These lists are neither trimmed nor comma-wrapped, so a key matches
							' only when the parameter itself has a comma on each side of it. An
							' excluded worker is marked not captured and keeps the prior Total and
							' exempt values.
							If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
								.Item("19").Capturado = False
								GoTo continuar
							ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
								.Item("19").Capturado = False
								GoTo continuar
							ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
								.Item("19").Capturado = False
								GoTo continuar
							ElseIf mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or _
								   mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
								.Item("19").Capturado = False
								GoTo continuar
							End If

							.Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
							Dim TopeExentoPorDia As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
							If .Item("19").Total > (TopeExentoPorDia * .Item("19").Cap1) Then
								.Item("EX19").Total = TopeExentoPorDia * .Item("19").Cap1
								.Item("19").Exento = TopeExentoPorDia * .Item("19").Cap1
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

		Catch ex As Exception
			MessageBox.Show("p_19_PRIMA_DOMINICAL_: " + ex.Message)
		End Try
' Both the exclusion jumps and the normal path end here, and the function returns Nothing.
continuar:
	End Function

End Class
