' Computes perception concepts for one worker and period, each method reading captured amounts
' (Capturado, Cap1..Cap3) or deriving an amount, then writing Total, Exento and Gravado on its
' concept in the shared CLS_COLLECTION_CONCEPTOS. Most methods also add a figure to the PGR1 or
' PGR2 accumulator concepts with +=, so those accumulators must start from a known value and each
' method runs once per calculation, or the amount is counted twice. Year-end bonus and
' profit-sharing split Total into an exempt part, capped at 30 or 15 times the UMA or minimum-wage
' daily figure in gPARAMS02, and a taxable part. Every method catches its own exception and shows
' it in a MessageBox, so a failure leaves the concepts partly updated and the caller carries on.
Imports LORVAVEX.ESPIRIT.MOD_VARIABLES
Imports LORVAVEX.ESPIRIT.CLS_NOMINA
Imports LORVAVEX.ESPIRIT.CALCULO.Listados
Partial Public Class CLS_CRYSTAL_MELTANIA_507
	Implements I_FORMULARIO

	''' <summary>
	''' Unlike the 27D-29B methods, Total is not cleared first, so an uncaptured 27B keeps whatever
	''' Total it had on entry and that value is still added to PGR1 as fully taxable.
	''' </summary>
	Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
										  ByVal mPERIODO As CLS_PERIODO,
										  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try

			With mCONCEPTOS
				If .Item("27B").Capturado Then
					.Item("27B").Total = .Item("27B").Cap1
				End If

				.Item("PGR1").Total += .Item("27B").Total

				.Item("27B").Exento = 0
				.Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
		Finally

		End Try
	End Function
	Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
										  ByVal mPERIODO As CLS_PERIODO,
										  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try

			With mCONCEPTOS
				' Cleared first so an uncaptured concept contributes 0 to PGR1 rather than a
				' leftover Total.
				.Item("27D").Total = 0
				If .Item("27D").Capturado Then
					.Item("27D").Total = .Item("27D").Cap1
				End If

				.Item("PGR1").Total += .Item("27D").Total

				.Item("27D").Exento = 0
				.Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
		Finally

		End Try
	End Function
	Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
										  ByVal mPERIODO As CLS_PERIODO,
										  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try

			With mCONCEPTOS
				.Item("27E").Total = 0
				If .Item("27E").Capturado Then
					.Item("27E").Total = .Item("27E").Cap1
				End If

				.Item("PGR1").Total += .Item("27E").Total

				.Item("27E").Exento = 0
				.Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
		Finally

		End Try
	End Function
	Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
										  ByVal mPERIODO As CLS_PERIODO,
										  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				.Item("28").Total = 0
				If .Item("28").Capturado Then
					.Item("28").Total = .Item("28").Cap1
				End If

				.Item("PGR1").Total += .Item("28").Total

				.Item("28").Exento = 0
				.Item("28").Gravado = .Item("28").Total - .Item("28").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
		Finally

		End Try
	End Function
	Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
										  ByVal mPERIODO As CLS_PERIODO,
										  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try

			With mCONCEPTOS
				.Item("29").Total = 0
				If .Item("29").Capturado Then
					.Item("29").Total = .Item("29").Cap1
				End If

				.Item("PGR1").Total += .Item("29").Total

				.Item("29").Exento = 0
				.Item("29").Gravado = .Item("29").Total - .Item("29").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_29_BONO_ : " & ex.Message)
		Finally

		End Try
	End Function
	Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
										  ByVal mPERIODO As CLS_PERIODO,
										  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try

			With mCONCEPTOS
				.Item("29B").Total = 0
				If .Item("29B").Capturado Then
					.Item("29B").Total = .Item("29B").Cap1
				End If

				.Item("PGR1").Total += .Item("29B").Total

				.Item("29B").Exento = 0
				.Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
		Finally

		End Try
	End Function
	''' <summary>
	''' Writes the same "29" concept and PGR1 as p_29_BONO_. Cap1 wins over Cap2, and Cap2 over
	''' Cap3. With all three at zero, Total is not reset and its prior value is added to PGR1.
	''' </summary>
	Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
											 ByVal mPERIODO As CLS_PERIODO,
											 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS

				If .Item("29").Cap1 <> 0 Then
					.Item("29").Total = .Item("29").Cap1
				ElseIf .Item("29").Cap2 <> 0 Then
					.Item("29").Total = .Item("29").Cap2
				ElseIf .Item("29").Cap3 <> 0 Then
					.Item("29").Total = .Item("29").Cap3
				End If
				.Item("PGR1").Total += .Item("29").Total
				.Item("29").Exento = 0
				.Item("29").Gravado = .Item("29").Total - .Item("29").Exento
			End With

		Catch ex As Exception
			MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
		Finally

		End Try
	End Function
	''' <summary>
	''' Year-end bonus computed as days times SueldoDiario or as a direct amount, with the exemption
	''' reduced by the EX30 yearly accumulation. Its taxable part goes to PGR2, and EX30 receives
	''' the exempt part.
	''' </summary>
	Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
										  ByVal mPERIODO As CLS_PERIODO,
										  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
										  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
		Try

			If mCONCEPTOS.Item("30").Capturado Then
				If mCONCEPTOS.Item("30").Cap1 <> 0 Then		'DIAS EN ESPECIE
					mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
				ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
					mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
				Else
					mCONCEPTOS.Item("30").Total = 0
				End If
			Else
				' Not captured: Cap1 is still read as a day count, so a zero Cap1 gives a zero
				' bonus.
				mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
			End If

			'---------------QUITAR EXCENTO MONTO ANUAL

			Dim ExentoAguinaldo As Double
			ExentoAguinaldo = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
			' Comparing the string forms treats an exemption already used in full as 0. Otherwise
			' the remainder is taken and clamped at 0 below. Example: daily figure 100 gives 3000,
			' and with 1000 accumulated 2000 remains.
			If CStr(ExentoAguinaldo) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
				ExentoAguinaldo = 0
			Else
				ExentoAguinaldo = ExentoAguinaldo - mANUALES.Item("EX30").AcumuladoAnual
			End If
			ExentoAguinaldo = IIf(ExentoAguinaldo <= 0, 0, ExentoAguinaldo)

			' Continuing the example: Total 2500 exceeds 2000, so EX30 = 2000, Exento = 2000,
			' Gravado = 500 and PGR2 grows by 500. A Total of 1500 would be fully exempt and add 0
			' to PGR2.
			If mCONCEPTOS.Item("30").Total > ExentoAguinaldo Then
				mCONCEPTOS.Item("EX30").Total = ExentoAguinaldo
				mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
				mCONCEPTOS.Item("30").Exento = ExentoAguinaldo
				mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
			Else
				mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
				mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
				mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
				mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
			End If
		Catch ex As Exception
			MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
		Finally

		End Try
	End Function
	''' <summary>
	''' Year-end bonus paid through the regular payroll. The 30-day exemption is reduced by
	''' what EX30 has already accumulated this year. No PGR total is updated here.
	''' </summary>
	Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
										  ByVal mPERIODO As CLS_PERIODO,
										  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
										  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				Dim mTrabajadorx As CLS_TRABAJADORc = mTRABAJADOR
				Dim mPeriodox As CLS_PERIODO = mPERIODO


				'-----------------------------CON EXENTO DE UMA A APLICAR
				Dim ExentoAguinaldo As Double
				' Remaining exemption for the year: 30 daily units less what EX30 has accumulated,
				' floored at 0 on the next line.
				ExentoAguinaldo = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30 - mANUALES.Item("EX30").AcumuladoAnual
				If ExentoAguinaldo < 0 Then ExentoAguinaldo = 0
				Dim MesSemanas As Integer
				' Holds the number of days in the month of the period's start date, tested for 31
				' below.
				MesSemanas = Date.DaysInMonth(Year(mPeriodox.FechaInicial), Month(mPeriodox.FechaInicial))

				'--------para usar la proporcion de acuerdo al dia final del año.
				If .Item("30").Capturado Then
					.Item("30").Total = .Item("30").Cap1

					If ExentoAguinaldo > .Item("30").Total Then
						.Item("30").Exento = .Item("30").Total
						.Item("30").Gravado = 0
					Else
						.Item("30").Exento = ExentoAguinaldo
						.Item("30").Gravado = .Item("30").Total - ExentoAguinaldo
					End If
					.Item("EX30").Total = .Item("30").Exento
				Else
					Dim aux_porciento As Double
					Dim incrementoSueldo As Integer = 0


					' One extra day is added to the day count only in a 31-day month, for a
					' Q-category period that ends the month, for a worker whose type starts with
					' "C", and only when PagoConfianza is on.
					If (MesSemanas = 31 And Mid(mPeriodox.Categoria, 1, 1) = "Q" And
						(mPeriodox.IsMesFin = True) And Mid(mTrabajadorx.TipoTrabajador.Trim, 1, 1) = "C" And
						gPARAMS02.PagoConfianza = True) Then
						incrementoSueldo = 1
					End If

					Dim AntPeriodoFin As Integer
					' Completed years plus one, the service year in progress. Hired in
					' December with the period ending the next January gives 0 + 1 = 1.
					AntPeriodoFin = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

					Dim fila_integracion As Data.DataRow()
					' Quotes in the worker type are doubled so the DataTable filter expression
					' stays well formed. antiguedad is compared as a quoted string.
					fila_integracion = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" &
															mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") &
															"' AND antiguedad = '" & AntPeriodoFin & "'")

					' With no matching row, aux_porciento stays 0 and the bonus for the period is
					' 0.
					If fila_integracion.Length > 0 Then
						aux_porciento = CInt(fila_integracion(0).Item("dias_aguinaldo")) / 365
					End If

					' Cap1 is overwritten with the daily accrual rate, so after this call it no
					' longer holds a captured amount.
					.Item("30").Cap1 = aux_porciento
					' Example: dias_aguinaldo 15 gives 15/365 ≈ 0.0411. With DNOM 15, DPEND 0, one
					' extra day and SueldoDiario 500, this is 0.0411 × 16 × 500 ≈ 328.77.
					.Item("30").Total = aux_porciento * (.Item("DNOM").Total + .Item("DPEND").Total + incrementoSueldo) * mTrabajadorx.SueldoDiario


					' Same exempt/taxable split as the captured branch. EX30 then mirrors the
					' exempt part.
					If ExentoAguinaldo > .Item("30").Total Then
						.Item("30").Exento = .Item("30").Total
						.Item("30").Gravado = 0
					Else
						.Item("30").Exento = ExentoAguinaldo
						.Item("30").Gravado = .Item("30").Total - ExentoAguinaldo
					End If
					.Item("EX30").Total = .Item("30").Exento
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
		Finally

		End Try
	End Function
	''' <summary>
	''' Profit-sharing payment, split at a fixed exemption of 15 daily units. Unlike the year-end
	''' bonus, no yearly accumulation is subtracted. The taxable part goes to PGR2.
	''' </summary>
	Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
				  ByVal mPERIODO As CLS_PERIODO,
				  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				' Cap1 has priority over Cap2, and Cap2 over Cap3. When the concept is not
				' captured, Total keeps its value on entry and is still split below.
				If .Item("31").Capturado Then
					If .Item("31").Cap1 <> 0 Then
						.Item("31").Total = .Item("31").Cap1
					ElseIf .Item("31").Cap2 <> 0 Then
						.Item("31").Total = .Item("31").Cap2
					ElseIf .Item("31").Cap3 <> 0 Then
						.Item("31").Total = .Item("31").Cap3
					Else
						.Item("31").Total = 0
					End If
				End If

				Dim ExentoPtu As Double
				ExentoPtu = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

				' Example: daily figure 100 gives an exemption of 1500, so a Total of 4000 yields
				' EX31 = 1500, Gravado = 2500 and PGR2 grows by 2500.
				If .Item("31").Total > ExentoPtu Then
					.Item("EX31").Total = ExentoPtu
					.Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
					.Item("31").Exento = ExentoPtu
					.Item("31").Gravado = .Item("31").Total - .Item("31").Exento
				Else
					.Item("EX31").Total = .Item("31").Total
					.Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
					.Item("31").Exento = .Item("31").Total
					.Item("31").Gravado = .Item("31").Total - .Item("31").Exento
				End If
			End With

		Catch ex As Exception
			MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
		Finally

		End Try
	End Function

	''' <summary>
	''' As with 27B, Total is not reset when nothing is captured, so a prior value flows into PGR1.
	''' </summary>
	Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
							   ByVal mPERIODO As CLS_PERIODO,
							   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try

			With mCONCEPTOS
				If .Item("31A").Capturado Then
					.Item("31A").Total = .Item("31A").Cap1
				End If
				.Item("PGR1").Total += .Item("31A").Total

				.Item("31A").Exento = 0
				.Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento

			End With
		Catch ex As Exception
			MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
		Finally

		End Try
	End Function
	''' <summary>
	''' Captured amount from Cap1, or Cap2 when Cap1 is zero. The full amount is added to PGR2 and
	''' treated as fully taxable.
	''' </summary>
	Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
			  ByVal mPERIODO As CLS_PERIODO,
			  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				If mCONCEPTOS.Item("32B").Capturado Then

					If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
						mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
					ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
						mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
					Else
						mCONCEPTOS.Item("32B").Total = 0
					End If
				End If

				.Item("PGR2").Total += .Item("32B").Total

				mCONCEPTOS.Item("32B").Exento = 0
				mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
			End With

		Catch ex As Exception
			MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
		Finally

		End Try
	End Function
	''' <summary>
	''' Punctuality bonus from captured values or from the gPARAMS02 rates. The result is capped at
	''' the daily figure times the DNOM days and treated as fully taxable. Neither PGR1 nor PGR2 is
	''' updated here.
	''' </summary>
	Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
								  ByVal mPERIODO As CLS_PERIODO,
								  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
								  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
								  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
								  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			Dim tempUma As Double
			tempUma = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

			Dim tempUmaCp As Double
			tempUmaCp = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


			Dim tempDnom As Double
			tempDnom = mCONCEPTOS.Item("DNOM").Total

			Dim tempLimit As Double
			' Ceiling for the computed bonus. Example: a daily figure of 100 and 15 DNOM days give
			' 1500.
			tempLimit = tempUma * tempDnom

			With mCONCEPTOS.Item("40")
				' The ceiling applies only in the computed branch, so a captured amount may exceed
				' it.
				If .Capturado Then
					If .Cap1 <> 0 Then
						.Total = .Cap1
					ElseIf .Cap2 <> 0 Then
						.Total = .Cap2
					ElseIf .Cap3 <> 0 Then
						.Total = .Cap3
					Else
						.Total = 0
					End If
				Else
					' Category "C" uses the Cp rate, or failing that the fixed Cc amount. Other
					' categories use the Sp rate, or failing that Sc prorated over 15 days. All
					' rates apply to DVIG minus DAUS days, except the fixed Cc amount.
					If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
						If gPARAMS02.PremioPuntualidadCp > 0 Then
							' Example: daily figure 100, Cp 0.1, DVIG 15 and DAUS 2 give 100 × 0.1
							' × 13 = 130, below the 1500 ceiling.
							.Total = tempUma * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
						ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
							.Total = gPARAMS02.PremioPuntualidadCc
						End If
					Else
						If gPARAMS02.PremioPuntualidadSp > 0 Then
							.Total = tempUma * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
						ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
							.Total = ((gPARAMS02.PremioPuntualidadSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total))
						End If
					End If
					If .Total >= tempLimit Then
						.Total = tempLimit
					End If
				End If
				.Exento = 0
				.Gravado = .Total - .Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
		Finally

		End Try

	End Function

	''' <summary>
	''' Attendance bonus by fixed amounts tied to company, branch and position prefix. Captured Cap1
	''' overrides all of these rules. The result is added to PGR1 as fully taxable.
	''' </summary>
	Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
									   ByVal mPERIODO As CLS_PERIODO,
									   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
									   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
									   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
									   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			Dim lDiasA As Double
			With mCONCEPTOS
				Dim mTrabajadorx As CLS_TRABAJADORc = mTRABAJADOR
				If .Item("40B").Capturado Then
					.Item("40B").Total = .Item("40B").Cap1
				Else
					' Absence days beyond DIAST, floored at 0. Any positive value cancels the
					' company 001 amounts below.
					lDiasA = .Item("DAUS").Total - .Item("DIAST").Total
					lDiasA = IIf(lDiasA < 0, 0, lDiasA)
					' The checks run in sequence, so a later match overwrites an earlier one. The
					' 188, 187 and 32 prefixes cannot overlap.
					If (mTrabajadorx.ClaveCompania.Trim = "001" And
						Mid(mTrabajadorx.ClavePuesto.Trim, 1, 3) = "188") Then
						.Item("40B").Total = 300
					End If
					If (mTrabajadorx.ClaveCompania.Trim = "001" And
						Mid(mTrabajadorx.ClavePuesto.Trim, 1, 3) = "187") Then
						.Item("40B").Total = 200
					End If
					If (mTrabajadorx.ClaveCompania.Trim = "001" And
						Mid(mTrabajadorx.ClavePuesto.Trim, 1, 2) = "32") Then
						.Item("40B").Total = 200
					End If
					' Example: company 001, position "1885", DAUS 3 and DIAST 1 give lDiasA = 2,
					' so the 300 set above becomes 0.
					If (mTrabajadorx.ClaveCompania.Trim = "001" And
					   (Mid(mTrabajadorx.ClavePuesto.Trim, 1, 3) = "188" Or
						Mid(mTrabajadorx.ClavePuesto.Trim, 1, 2) = "32" Or
						Mid(mTrabajadorx.ClavePuesto.Trim, 1, 3) = "187")) Then
						If lDiasA > 0 Then
							.Item("40B").Total = 0
						End If
					End If
					' This amount is set regardless of absences. A worker matching no rule keeps
					' the Total it had on entry.
					If (mTrabajadorx.ClaveCompania.Trim = "005" And
						mTrabajadorx.ClaveSucursal.Trim = "012" And
						Mid(mTrabajadorx.ClavePuesto.Trim, 1, 3) = "188") Then
						.Item("40B").Total = 100
					End If
				End If

				.Item("PGR1").Total += .Item("40B").Total
				.Item("40B").Exento = 0
				.Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

			End With
		Catch ex As Exception
			MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
		Finally

		End Try

	End Function
	''' <summary>
	''' Assistance bonus built like p_40_PremioPuntualidad, with the same DNOM ceiling on the
	''' computed path and no PGR update.
	''' </summary>
	Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
									  ByVal mPERIODO As CLS_PERIODO,
									  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
									  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
									  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
									  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			Dim tempUma As Double
			tempUma = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

			Dim tempUmaCp As Double
			tempUmaCp = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


			Dim tempDnom As Double
			tempDnom = mCONCEPTOS.Item("DNOM").Total

			Dim tempLimit As Double
			tempLimit = tempUma * tempDnom

			With mCONCEPTOS.Item("41")
				If .Capturado Then
					If .Cap1 <> 0 Then
						.Total = .Cap1
					ElseIf .Cap2 <> 0 Then
						.Total = .Cap2
					ElseIf .Cap3 <> 0 Then
						.Total = .Cap3
					Else
						.Total = 0
					End If
				Else
					If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
						If gPARAMS02.PremioAsistenciaCp > 0 Then
							.Total = tempUma * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
						ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
							.Total = gPARAMS02.PremioAsistenciaCc
						End If
					Else
						' For categories other than "C" the prorated Sc amount is tried before the
						' Sp rate, the reverse of the order in p_40_PremioPuntualidad. Example: Sc
						' 150, DVIG 15 and DAUS 0 give 150.
						If gPARAMS02.PremioAsistenciaSc > 0 Then
							.Total = gPARAMS02.PremioAsistenciaSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
						ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
							.Total = tempUma * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
						End If
					End If
					If .Total >= tempLimit Then
						.Total = tempLimit
					End If
				End If
				.Exento = 0
				.Gravado = .Total - .Exento
			End With

		Catch ex As Exception
			MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
		Finally

		End Try

	End Function


End Class
