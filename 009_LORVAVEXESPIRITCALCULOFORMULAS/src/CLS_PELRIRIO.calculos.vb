' Calculates payroll tax and benefit concepts for one worker and one period by reading and
' overwriting Total, Exento and Gravado on concept items keyed by code, such as "PGR1", "IMP1",
' "CRED", "51" and "51A". Month-to-date values come from AcumuladoMensual in the annual
' collection, and the period flags IsMesFin, Categoria, SecuenciasMes and SecuenciaActual choose
' between a projection and a month-end settlement. In the tax routines, IMP1 is the tax and CRED
' the credit, and their difference goes to 51 when positive or 51A when negative. A captured value
' (Capturado with Cap1) replaces the computed one at each step. Exceptions are caught and shown in
' a message box, and none of the functions return a value.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MODELO
Imports LORVAVEX.ESPIRIT.DB
Imports System.Math
Partial Public Class CLS_PELRIRIO
	Implements I_FORMULARIO
	''' <summary>
	''' Concept 53 depends on concept 45: when 53 is captured its Cap1 is written to both 53 and 45,
	''' so the captured amount also replaces 45's total; otherwise 53 copies 45's total, which must
	''' already be computed.
	''' </summary>
	Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		Try
			'************************** CONCEPTO 53: VALES DE DESPENSA ****************************
			'================================================================================
			' 06/Ene/2021
			'================================================================================
			'CALCULO IGUAL AL CONCEPTO 45
			'================================================================================
			With mCONCEPTOS
				If .Item("53").Capturado = True Then
					.Item("53").Total = .Item("53").Cap1
					.Item("45").Total = .Item("53").Cap1
				Else
					.Item("53").Total = .Item("45").Total
				End If
			End With
			'================================================================================
		Catch ex As Exception
			' A missing key or other failure is only reported, and any totals set before the
			' failure stay as written.
			MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Projects monthly income tax by days. Taxable pay to date is scaled to a full month of
	''' gParams02.DiasProyecta days, taxed with the monthly table, and then scaled back to the days
	''' in this period. At month end the tax is instead settled on the real monthly total, less the
	''' tax already withheld. Example outside month end: PGR1 7500, no prior accumulation, 15 days
	''' and DiasProyecta 30 give a base of 7500 / 15 * 30 = 15000, and the tax on 15000 is later
	''' multiplied by 15 / 30.
	''' </summary>
	Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
		Dim Limite_inferior As Double, Cuota_fija As Double, Excedente As Double, Ispt As Double, Tasa_exd As Double, SUBSIDIO As Double, SumaQuincenal As Double, ImpuestoTotal As Double, Resultado As Double
		Dim AcumQuinAnterior As Double, GravadoMes As Double
		Dim TablaIsptSem As CLS_TABLAS_IMPUESTOS
		Dim Tabla As CLS_TABLAS_IMPUESTOS
		Dim TablaSusidio As CLS_TABLAS_IMPUESTOS
		Dim mT As CLS_TRABAJADORc
		Try
			mT = mTRABAJADOR
			With mCONCEPTOS
				Dim mPER As CLS_PERIODO
				Dim mANU As CLS_COLLECTION_CONCEPTOS
				Dim mDiasProyecta As Double

				mPER = mPERIODO
				mANU = mANUALES
				mDiasProyecta = gPARAMS02.DiasProyecta

				'================================================================================
				' 06/Ene/2021
				'================================================================================
				'No proyecta ausencias 
				'================================================================================
				SumaQuincenal = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total + .Item("DVAA").Total +
				.Item("SEPVA").Total

				'proyecta sumaq - ausencias...
				SumaQuincenal -= .Item("DAUS").Total
				'================================================================================

				'acum quincenal anterior
				AcumQuinAnterior = mANU("DVIG").AcumuladoMensual + mANU("SEPD").AcumuladoMensual + mANU("DPEND").AcumuladoMensual + mANU("DVAC").AcumuladoMensual + mANU("DIASC").AcumuladoMensual + mANU("DVAA").AcumuladoMensual +
				mANU("SEPVA").AcumuladoMensual

				'y también se le resta los días de Ausencia
				AcumQuinAnterior -= mANU("DAUS").AcumuladoMensual

				' Days in the month so far: the days of this period net of absences plus the days
				' already accumulated this month net of absences. Outside month end this must be
				' nonzero for the projected base to be finite.
				ImpuestoTotal = SumaQuincenal + AcumQuinAnterior

				GravadoMes = mDiasProyecta

				' Tax and credit are computed only when there is positive taxable pay; otherwise
				' IMP1, SUBS and CRED are all zeroed below.
				If .Item("PGR1").Total > 0 Then

					' At month end the base is the real accumulated taxable pay plus this period's
					' pay, with no projection.
					If mPER.IsMesFin Then
						Resultado = mANU("PGR1").AcumuladoMensual + .Item("PGR1").Total
					Else
						Resultado = (.Item("PGR1").Total + mANU("PGR1").AcumuladoMensual) / ImpuestoTotal * GravadoMes
					End If

					' A captured PGR1 replaces both the concept total and the table base, which
					' discards the projection just computed.
					If .Item("PGR1").Capturado Then
						.Item("PGR1").Total = .Item("PGR1").Cap1
						Resultado = .Item("PGR1").Total
					End If
					' Each table is looked up by the amount being taxed. The 113 table supplies
					' the bracket for the tax, and the CuotaFija of the 115 table is used as the
					' credit.
					Tabla = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Resultado)
					TablaIsptSem = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Resultado)
					TablaSusidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Resultado)
					'
					' OBTENIENDO LOS DATOS DE LA TABLA PARA SACAR ISPT PROYECTADO MENSUAL
					'
					Limite_inferior = Tabla.LimiteInferior
					Cuota_fija = Tabla.CuotaFija
					Excedente = Tabla.Excedente
					Tasa_exd = Excedente / 100
					' Bracket formula: (base − lower limit) × rate + fixed fee. With illustrative
					' bracket values of limit 10000, rate 10 and fee 500, a base of 15000 gives
					' 5000 × 0.10 + 500 = 1000.
					Ispt = (Resultado - Limite_inferior) * Tasa_exd + Cuota_fija

					'======================================================================================================
					' 15/Ene/2021
					'======================================================================================================
					If mPER.IsMesFin Then
						' At month end, the tax already withheld this month is subtracted, so this
						' period pays only the difference.
						Ispt -= mANU("IMP1").AcumuladoMensual
					Else
						' Outside month end, the monthly tax is prorated to this period's days,
						' for example 1000 / 30 * 15 = 500.
						Ispt = Ispt / mDiasProyecta * SumaQuincenal
					End If
					.Item("IMP1").Total = Ispt
					'======================================================================================================

					If .Item("IMP1").Capturado Then
						.Item("IMP1").Total = .Item("IMP1").Cap1
					End If
					' SUBS is always cleared in this routine, and only CRED carries the credit.
					.Item("SUBS").Total = 0
					SUBSIDIO = TablaSusidio.CuotaFija

					'======================================================================================================
					' 15/Ene/2021
					'======================================================================================================
					If mPER.IsMesFin Then
						' At month end, the credit already given is subtracted and the rest is
						' prorated by this period's days over mPER.Dias.
						SUBSIDIO -= mANU("CRED").AcumuladoMensual
						SUBSIDIO = SUBSIDIO / mPER.Dias * SumaQuincenal
					Else
						' Outside month end, the credit is prorated the same way as the tax, by
						' SumaQuincenal over DiasProyecta.
						SUBSIDIO = SUBSIDIO / mDiasProyecta * SumaQuincenal
					End If
					'======================================================================================================
					.Item("CRED").Total = SUBSIDIO
					If .Item("CRED").Capturado Then
						.Item("CRED").Total = .Item("CRED").Cap1
					End If
				Else
					.Item("IMP1").Total = 0
					.Item("SUBS").Total = 0
					.Item("CRED").Total = 0
				End If

				' A net of exactly zero assigns neither branch, so 51 and 51A keep whatever totals
				' they already had.
				Resultado = .Item("IMP1").Total - .Item("CRED").Total

				If Resultado > 0 Then
					.Item("51").Total = Resultado
					.Item("51A").Total = 0
				ElseIf Resultado < 0 Then
					.Item("51").Total = 0
					.Item("51A").Total = Resultado
				End If

				'----------------------------------------------------
				' 30/NOV/2021
				'----------------------------------------------------
				If .Item("IMP1").Total < 0 Then
					.Item("800").Total = .Item("IMP1").Total * -1
					.Item("51").Total = 0
					.Item("51A").Total = 0
				End If
				'----------------------------------------------------

				If .Item("51").Capturado Then
					.Item("51").Total = .Item("51").Cap1
					.Item("51A").Total = 0
				End If
				If .Item("51A").Capturado Then
					.Item("51").Total = 0
					.Item("51A").Total = .Item("51A").Cap1
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("d_51_ISR_ (" & mT.Clave.Trim & "): " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Projects tax by pay sequences, such as weeks or fortnights, instead of days. This period's
	''' taxable pay is assumed to repeat for every remaining sequence of the month, the monthly tax
	''' on that projection less tax already withheld is computed, and the result is spread evenly
	''' over the remaining sequences.
	''' </summary>
	Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
		Dim Limite_inferior As Double, Cuota_fija As Double, Excedente As Double, Ispt As Double, Tasa_exd As Double, SUBSIDIO As Double, Resultado As Double
		Dim SecuenciasFaltantes As Integer
		Dim TablaIspt As CLS_TABLAS_IMPUESTOS
		Dim TablaIsptSem As CLS_TABLAS_IMPUESTOS
		Dim TablaSusidio As CLS_TABLAS_IMPUESTOS
		Dim mT As CLS_TRABAJADORc
		Try
			mT = mTRABAJADOR
			With mCONCEPTOS
				Dim mPER As CLS_PERIODO
				Dim mANU As CLS_COLLECTION_CONCEPTOS

				mPER = mPERIODO
				mANU = mANUALES

				' The count includes the current sequence: with 4 sequences in the month and
				' current sequence 2, there are 3 left. The value is forced to at least 1 so the
				' later divisions never use zero or a negative count.
				SecuenciasFaltantes = mPER.SecuenciasMes - mPER.SecuenciaActual + 1
				If SecuenciasFaltantes <= 0 Then SecuenciasFaltantes = 1

				' A captured PGR1 is used as the whole base, without multiplying by the remaining
				' sequences.
				If .Item("PGR1").Capturado Then
					.Item("PGR1").Total = .Item("PGR1").Cap1
					Resultado = .Item("PGR1").Total
				Else
					' Projected monthly base. Example: PGR1 2000 with 3 sequences left and 2000
					' accumulated gives 2000 * 3 + 2000 = 8000.
					Resultado = .Item("PGR1").Total * SecuenciasFaltantes + mANU("PGR1").AcumuladoMensual
				End If

				' The check uses PGR1 after any capture, so a captured zero also skips the
				' calculation.
				If .Item("PGR1").Total > 0 Then
					TablaIspt = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Resultado)
					TablaIsptSem = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Resultado) ' ISSPT por secuencia.
					TablaSusidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Resultado) ' Subsidio por secuencia.

					If .Item("IMP1").Capturado Then
						.Item("IMP1").Total = .Item("IMP1").Cap1
					Else
						Limite_inferior = TablaIspt.LimiteInferior
						Cuota_fija = TablaIspt.CuotaFija
						Excedente = TablaIspt.Excedente
						Tasa_exd = Excedente / 100
						Ispt = (Resultado - Limite_inferior) * Tasa_exd + Cuota_fija
						' The tax on the projected month minus the IMP1 already withheld is the
						' amount still owed for the rest of the month.
						.Item("IMP1").Total = Ispt - mANU("IMP1").AcumuladoMensual
					End If

					If .Item("CRED").Capturado Then
						.Item("CRED").Total = .Item("CRED").Cap1
					Else
						SUBSIDIO = TablaSusidio.CuotaFija
						' The credit is treated like the tax: the table credit for the projected
						' month minus the credit already given.
						.Item("CRED").Total = SUBSIDIO - mANU("CRED").AcumuladoMensual
					End If

					' Both amounts, captured ones included, are divided over the remaining
					' sequences. Example: 900 still owed with 3 sequences left gives 300 this
					' period.
					.Item("IMP1").Total = .Item("IMP1").Total / SecuenciasFaltantes
					.Item("CRED").Total = .Item("CRED").Total / SecuenciasFaltantes

				Else
					.Item("IMP1").Total = 0
					.Item("CRED").Total = 0
					.Item("SUBS").Total = 0
				End If

				Resultado = .Item("IMP1").Total - .Item("CRED").Total

				If Resultado > 0 Then
					.Item("51").Total = Resultado
					.Item("51A").Total = 0
				ElseIf Resultado < 0 Then
					.Item("51").Total = 0
					.Item("51A").Total = Resultado
				End If

				If .Item("51").Capturado Then
					.Item("51").Total = .Item("51").Cap1
					.Item("51A").Total = 0
				End If
				' When both 51 and 51A are captured, this later check wins and 51 ends at 0.
				If .Item("51A").Capturado Then
					.Item("51A").Total = .Item("51A").Cap1
					.Item("51").Total = 0
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("d_51_ISPT_Proyecta (" & mT.Clave.Trim & "): " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Projects monthly tax by adding the worker's daily salary for the days still to come after
	''' this period, then prorates the tax and credit by the days paid in this period. At month end
	''' it settles against what was already withheld or credited. Weekly and fortnightly periods are
	''' handled separately, and outside month end a net credit is not paid.
	''' </summary>
	Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
		Dim Limite_inferior As Double, Cuota_fija As Double, Excedente As Double, Ispt As Double, Tasa_exd As Double, SUBSIDIO As Double, Resultado As Double
		Dim SecuenciasFaltantes As Double
		Dim TablaIspt As CLS_TABLAS_IMPUESTOS
		Dim TablaIsptSem As CLS_TABLAS_IMPUESTOS
		Dim TablaSusidio As CLS_TABLAS_IMPUESTOS
		Dim mT As CLS_TRABAJADORc
		Try
			mT = mTRABAJADOR
			With mCONCEPTOS
				Dim mPER As CLS_PERIODO
				Dim mANU As CLS_COLLECTION_CONCEPTOS

				mPER = mPERIODO
				mANU = mANUALES

				SecuenciasFaltantes = mPER.SecuenciasMes - mPER.SecuenciaActual + 1
				If SecuenciasFaltantes <= 0 Then SecuenciasFaltantes = 1

				'----------- Cambios 16 Nov 2022 ---------''
				' CALCULA SUELDO GRAVADO PARA DESPUES HACER LA PROYECCION.
				Dim ISPT_SECUENCIA_SUELDO_GRAVADO As Integer = CInt(IIf(mPER.Categoria = "SEMANAL", 7, 15))

				' Future days after the current sequence. Example: weekly, 4 sequences, current 2
				' gives 3 * 7 = 21, minus 7 = 14. At month end the value is 0, so nothing is
				' projected.
				Dim ISPT_TOTAL_DIAS_ACTUAL As Double = IIf(mPER.IsMesFin,
				                                           0,
				                                           SecuenciasFaltantes * ISPT_SECUENCIA_SUELDO_GRAVADO)
				If ISPT_TOTAL_DIAS_ACTUAL > 0 Then
					ISPT_TOTAL_DIAS_ACTUAL -= ISPT_SECUENCIA_SUELDO_GRAVADO
				End If

				' The same remaining days but including the current sequence, which is 21 in the
				' example above. It is zero only at month end, and only non-month-end branches
				' divide by it.
				Dim TotalDiasIsptClases As Double = IIf(mPER.IsMesFin,
				                                        0,
				                                        SecuenciasFaltantes * ISPT_SECUENCIA_SUELDO_GRAVADO)
				' Tomamos en cuenta los dias que faltan PERIODO = SecuenciasFaltantes

				' TOTAL DE DIAS QUE SE LE AFECTAN AL ISPT PROYECTADO. 
				Dim TotalDiasIsptTodos As Integer = mPER.SecuenciasMes * ISPT_SECUENCIA_SUELDO_GRAVADO

				' DiasIspt holds the paid days of this period. DiasIsptYa holds those days plus
				' the month's accumulated days, rounded by CInt. The zero checks below clear tax
				' and credit when no days are counted.
				Dim DiasIspt As Double = .Item("DVIG").Total + .Item("SEPD").Total +
				.Item("DVAC").Total + .Item("DVAA").Total + .Item("SEPVA").Total

				' PARA LA SUMATORIA YA HISTORICO DEL ISPT... ACUM.
				Dim DiasIsptYa As Integer = CInt(DiasIspt +
				      mANU("DVIG").AcumuladoMensual +
				      mANU("SEPD").AcumuladoMensual +
				      mANU("DVAC").AcumuladoMensual +
				      mANU("DVAA").AcumuladoMensual +
				      mANU("SEPVA").AcumuladoMensual)

				If .Item("PGR1").Capturado Then
					.Item("PGR1").Total = .Item("PGR1").Cap1
					Resultado = .Item("PGR1").Total
				Else
					' Example: PGR1 2100, 2100 accumulated, SueldoDiario 300 and 14 future days
					' give a base of 2100 + 2100 + 4200 = 8400.
					Resultado = .Item("PGR1").Total + mANU("PGR1").AcumuladoMensual + mT.SueldoDiario * ISPT_TOTAL_DIAS_ACTUAL
				End If

				If .Item("PGR1").Total > 0 Then
					TablaIspt = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Resultado)
					TablaIsptSem = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Resultado) ' ISSPT por secuencia.
					TablaSusidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Resultado) ' Subsidio por secuencia.

					If .Item("IMP1").Capturado Then
						.Item("IMP1").Total = .Item("IMP1").Cap1
					Else
						Limite_inferior = TablaIspt.LimiteInferior
						Cuota_fija = TablaIspt.CuotaFija
						Excedente = TablaIspt.Excedente
						Tasa_exd = Excedente / 100
						Ispt = (Resultado - Limite_inferior) * Tasa_exd + Cuota_fija

						' Categoria values other than "SEMANAL" or "QUINCENAL" match neither
						' block, so IMP1 keeps its earlier total.
						If mPER.Categoria = "SEMANAL" Then
							If mPER.IsMesFin Then
								If (DiasIsptYa + DiasIspt) = 0 Then
									.Item("IMP1").Total = 0
								Else
									.Item("IMP1").Total = Ispt - mANU("IMP1").AcumuladoMensual
								End If
							Else
								If (DiasIsptYa + DiasIspt) = 0 Then
									.Item("IMP1").Total = 0
								Else
									' Weekly projection: the tax still owed is prorated by this
									' period's days. Example: (1000 − 200) / 21 * 7 ≈ 266.67.
									.Item("IMP1").Total = (Ispt - mANU("IMP1").AcumuladoMensual) / TotalDiasIsptClases * DiasIspt
								End If
							End If
						End If

						If mPER.Categoria = "QUINCENAL" Then
							If mPER.IsMesFin Then
								If (DiasIsptYa + DiasIspt) = 0 Then
									.Item("IMP1").Total = 0
								Else
									.Item("IMP1").Total = Ispt - mANU("IMP1").AcumuladoMensual
								End If
							Else
								If (DiasIsptYa + DiasIspt) = 0 Then
									.Item("IMP1").Total = 0
								Else
									' The fortnightly projection prorates the full projected tax
									' without subtracting tax already withheld, unlike the weekly
									' branch.
									.Item("IMP1").Total = Ispt / TotalDiasIsptClases * DiasIspt
								End If
							End If
						End If
					End If

					If .Item("CRED").Capturado Then
						.Item("CRED").Total = .Item("CRED").Cap1
					Else
						SUBSIDIO = TablaSusidio.CuotaFija
						' A zero table credit produces no credit. If credit was already given this
						' month, that credit is reversed as a negative CRED.
						If SUBSIDIO > 0 Then

							If mPER.Categoria = "SEMANAL" Then
								If mPER.IsMesFin Then
									If (DiasIsptYa + DiasIspt) = 0 Then
										.Item("CRED").Total = 0
									Else
										.Item("CRED").Total = SUBSIDIO - mANU("CRED").AcumuladoMensual
									End If
								Else
									If (DiasIsptYa + DiasIspt) = 0 Then
										.Item("CRED").Total = 0
									Else
										.Item("CRED").Total = (SUBSIDIO - mANU("CRED").AcumuladoMensual) / TotalDiasIsptClases * DiasIspt
									End If
								End If
							End If
							If mPER.Categoria = "QUINCENAL" Then
								If mPER.IsMesFin Then
									If (DiasIsptYa + DiasIspt) = 0 Then
										.Item("CRED").Total = 0
									Else
										.Item("CRED").Total = SUBSIDIO - mANU("CRED").AcumuladoMensual
									End If
								Else
									If (DiasIsptYa + DiasIspt) = 0 Then
										.Item("CRED").Total = 0
									Else
										' As with the tax, the fortnightly branch prorates the
										' full credit without subtracting the credit already
										' given.
										.Item("CRED").Total = SUBSIDIO / TotalDiasIsptClases * DiasIspt
									End If
								End If
							End If
						Else
							.Item("CRED").Total = 0
							If mANU("CRED").AcumuladoMensual > 0 Then
								.Item("CRED").Total = (mANU("CRED").AcumuladoMensual) * -1
							End If
						End If
					End If
				Else
					.Item("IMP1").Total = 0
					.Item("CRED").Total = 0
				End If

				Resultado = .Item("IMP1").Total - .Item("CRED").Total

				If Resultado > 0 Then
					.Item("51").Total = Resultado
					.Item("51A").Total = 0
				ElseIf Resultado < 0 Then
					.Item("51").Total = 0
					.Item("51A").Total = Resultado
				End If

				' Outside month end, any net credit is dropped: 51 and 51A are cleared and CRED is
				' set equal to IMP1, so the period nets to zero.
				If mPER.IsMesFin = False And .Item("51A").Total <> 0 Then
					.Item("51").Total = 0
					.Item("51A").Total = 0
					.Item("CRED").Total = .Item("IMP1").Total
				End If

				If mPER.IsMesFin = True And .Item("51A").Total < 0 Then
					' At month end, a net credit is scaled by the accumulated DVIG and SEPD days
					' plus this period's days over the full month's days. Example: weekly with 4
					' sequences gives 28 days, and (14 + 7) / 28 of −100 is −75.
					.Item("51A").Total = .Item("51A").Total / TotalDiasIsptTodos * (mANU("DVIG").AcumuladoMensual + mANU("SEPD").AcumuladoMensual + DiasIspt)
				End If

				If .Item("51").Capturado Then
					.Item("51").Total = .Item("51").Cap1
					.Item("51A").Total = 0
				End If
				' The 51A capture runs last, so it wins when both concepts are captured.
				If .Item("51A").Capturado Then
					.Item("51A").Total = .Item("51A").Cap1
					.Item("51").Total = 0
				End If

			End With

		Catch ex As Exception
			MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & mT.Clave.Trim & "): " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Computes tax and credit directly from the period's named table on PGR1, with no projection
	''' and no monthly accumulation, then splits the net into 51 or 51A.
	''' </summary>
	Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		Dim Resultado As Double, Credito As Double, ISPT As Double
		Dim mT As CLS_TRABAJADORc
		Try
			mT = mTRABAJADOR
			With mCONCEPTOS
				Resultado = .Item("PGR1").Total
				ISPT = 0
				Credito = 0
				' For zero or negative taxable pay, tax and credit stay 0 before captures are
				' applied.
				If Resultado > 0 Then
					ISPT = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, Resultado) ' EN BASE A UN SUELDO TOMAR EL DATO DE LA TABLA
					Credito = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, Resultado) ' CALCULA SUBSIDIO SEGUN TABLA
				End If
				.Item("IMP1").Total = ISPT
				.Item("CRED").Total = Credito
				If .Item("IMP1").Capturado Then
					.Item("IMP1").Total = .Item("IMP1").Cap1
				End If
				If .Item("CRED").Capturado Then
					.Item("CRED").Total = .Item("CRED").Cap1
				End If
				Resultado = .Item("IMP1").Total - .Item("CRED").Total
				If Resultado > 0 Then
					.Item("51").Total = Resultado
					.Item("51A").Total = 0
				ElseIf Resultado < 0 Then
					.Item("51").Total = 0
					.Item("51A").Total = Resultado
				End If
				If .Item("51").Capturado Then
					.Item("51").Total = .Item("51").Cap1
					.Item("51A").Total = 0
				End If
				' Applied after the 51 capture, so a captured 51A clears 51.
				If .Item("51A").Capturado Then
					.Item("51A").Total = .Item("51A").Cap1
					.Item("51").Total = 0
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("d_51_ISPT_SegunTabla (" & mT.Clave.Trim & "): " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Concept 51C is not computed here: only a captured Cap1 sets its total, and its exempt and
	''' taxable parts are always zeroed.
	''' </summary>
	Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
		Try
			'************************** CONCEPTO 51C: ISR INDEMNIZACIONES ****************************
			'================================================================================
			' 06/Ene/2021
			'================================================================================
			'CAMBIOS AL CONCEPTO 51C - ISR INDEMNIZACIONES
			'================================================================================
			With mCONCEPTOS
				If .Item("51C").Capturado Then
					.Item("51C").Total = .Item("51C").Cap1
				End If
				.Item("51C").Exento = 0
				.Item("51C").Gravado = 0
			End With
			'================================================================================
		Catch ex As Exception
			MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Like 51C, concept 51D takes only a captured Cap1 as its total and always has its exempt and
	''' taxable parts cleared.
	''' </summary>
	Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
		Try
			'************************** CONCEPTO 51D: ISR AJUSTE ANUAL****************************
			'================================================================================
			' 06/Ene/2021
			'================================================================================
			'CAMBIOS AL CONCEPTO 51D ISR AJUSTE ANUAL
			'================================================================================
			With mCONCEPTOS
				If .Item("51D").Capturado Then
					.Item("51D").Total = .Item("51D").Cap1
				End If
				.Item("51D").Exento = 0
				.Item("51D").Gravado = 0
			End With
			'================================================================================
		Catch ex As Exception
			MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Computes tax on annual gratification items (30, 21 and 29) whose Reglamento is 86 by finding
	''' a marginal rate. The base tax D6 is computed on a 30-day salary. For each item, the taxable
	''' amount is prorated to one month (× 30 / 365) and added to that salary, and the extra tax
	''' divided by the prorated amount is applied to the whole taxable amount. The sum goes to 51B.
	''' Example: salary 15000, taxable 36500 prorated to 3000, and a tax increase of 600 give a rate
	''' of 0.2 and a tax of 7300.
	''' </summary>
	Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		Dim D6 As CLS_IMPUESTOS = New CLS_IMPUESTOS(), D7 As CLS_IMPUESTOS = New CLS_IMPUESTOS(), D8 As CLS_IMPUESTOS = New CLS_IMPUESTOS()
		Try
			'=========================================================================================
			' 06/Ene/2021
			' METODO PARA SUMAR LAS GRATIFICACIONES ANUALES EN EL CONCEPTO 51B
			' CODIGO REGLAMENTO = 86
			'=========================================================================================
			' PASO 1
			' PRIMA VACACIONAL = 1960.12 * 10 DIAS = 19601 al año
			'19601 / 10 + 1960.12 = Renta diaria + Prima vacac. = Suma
			' Suma * 30/30.4 = X
			' Suma * 30/7 * 2% = Y
			' X - Y = Proporcional
			' PASO 2 ISPT : (RentA diaria + prima ya proporcional) - RentA diaria proporcional = ISPT1
			' PASO 3 ISPT : (RentA diaria + prima ya proporcional + Prima dominical) - RentA diaria proporcional = ISPT2
			' PASO 4 ISPT : (RentA diaria + prima ya proporcional + Prima dominical + BONO partipa diaria) - RentA diaria proporcional = ISPT3
			' FIN
			'=========================================================================================

			' NOMINA MENSUAL 30/NOV/2021
			'
			' 1.- VERIFICAR SI ES NOMINA MENSUAL...
			' 2.- SACAR EL ISPT W
			' 3.- SACAR EL ISPT X = GRAVADO + 20%
			' 4.- W - X = F6
			' 5.- F6 - (W*AUSENCIA)
			' 6.- REGLAMENTO = 86
			'
			Dim DX As Double
			Dim GRAVADO30 As Double, GravadoMensual As Double, Resultado As Double
			Dim P1 As Double, P2 As Double, MyPrimaVacaProporcional As Double, MyPartipaProporcional As Double, Parti1 As Double
			Dim SdoDInfo As Double, SDOT15 As Double
			Dim ISPTTotal30 As Double
			Dim ISPTTotal21 As Double
			Dim SumaISPTs As Double
			Dim ISPT30 As Double, ISPT21 As Double, ISPT29 As Double

			Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

			' Fixed 30-day month used both for the salary base and for prorating annual amounts.
			Dim mDiasMesFin As Integer = 30
			' FACTOR = 30/365 = 0.08219178082191780821917808219178
			' LA PROYECCION SE HACE EN LOS DIAS DEL AÑO...

			' NOMINA MENSUAL *****
			SdoDInfo = mTRABAJADOR.SueldoDiario * mDiasMesFin

			' The base tax is computed once and subtracted from each item's tax below.
			D6.CalculoReglamento113SinSubsEmp_(SdoDInfo)

			' PASO 1
			If mC.Item("30").Reglamento = 86 Then
				' Verificar si ya se capturo
				If mC("51B").Capturado = True Then
					' A captured 51B skips the item 30 calculation; the same capture overrides the
					' final total below.
					ISPTTotal30 = mC("51B").Cap1
				Else
					' With 51D captured, its Cap1 is used only when Cap3 is 1; any other Cap3
					' leaves the item 30 tax at 0 and skips the calculation.
					If mC("51D").Capturado = True Then
						If mC("51D").Cap3 = 1 Then
							ISPTTotal30 = mC("51D").Cap1
						End If
					Else
						' Only the taxable part, which is the total minus the exempt amount in
						' EX30, is used.
						GRAVADO30 = mC("30").Total - mC("EX30").Total
						' MARZO 15/21 *
						GravadoMensual = GRAVADO30 / 365 * mDiasMesFin
						P1 = SdoDInfo + GravadoMensual
						' Calcula ISPT de gravado mensual
						D7.CalculoReglamento113SinSubsEmp_(P1)

						SumaISPTs = D7.ISPT - D6.ISPT
						' A zero prorated amount would make the rate undefined, so the tax is set
						' to 0 instead.
						If GravadoMensual <> 0 Then
							DX = SumaISPTs / GravadoMensual
							ISPTTotal30 = GRAVADO30 * DX
						Else
							ISPTTotal30 = 0
						End If
					End If
				End If
			Else
				ISPTTotal30 = 0
			End If

			If mC.Item("21").Reglamento = 86 Then
				' Item 21 uses the same marginal-rate method, net of the exempt amount in EX21.
				GRAVADO30 = mC.Item("21").Total - mC.Item("EX21").Total
				'MARZO 15/21 *
				P1 = SdoDInfo + (GRAVADO30 / 365 * mDiasMesFin)

				' Calcula ISPT de gravado mensual
				D8.CalculoReglamento113SinSubsEmp_(P1)

				SumaISPTs = D8.ISPT - D6.ISPT
				If (GRAVADO30 / 365 * mDiasMesFin) <> 0 Then
					'MARZO 15/21 *
					DX = SumaISPTs / (GRAVADO30 / 365 * mDiasMesFin)
					ISPTTotal21 = GRAVADO30 * DX
				Else
					ISPTTotal21 = 0
				End If
			Else
				ISPTTotal21 = 0
			End If

			If mC.Item("29").Reglamento = 86 Then
				' Item 29 uses its full total with no exempt deduction. D8 is reused, so its ISPT
				' is recomputed here before the subtraction.
				GRAVADO30 = mC.Item("29").Total
				'MARZO 15/21 *
				P1 = SdoDInfo + (GRAVADO30 / 365 * mDiasMesFin)

				' Calcula ISPT de gravado mensual
				D8.CalculoReglamento113SinSubsEmp_(P1)

				SumaISPTs = D8.ISPT - D6.ISPT
				If (GRAVADO30 / 365 * mDiasMesFin) <> 0 Then
					'MARZO 15/21 *
					DX = SumaISPTs / (GRAVADO30 / 365 * mDiasMesFin)
					Parti1 = GRAVADO30 * DX

				Else
					Parti1 = 0
				End If
			Else
				Parti1 = 0
			End If

			If mC("51B").Capturado Then
				mC("51B").Total = mC("51B").Cap1
			Else
				' The three item taxes are summed, and a negative sum is clamped to 0.
				mC("51B").Total = ISPTTotal30 + ISPTTotal21 + Parti1
				'Proporcional alza ISPTTotal30 e ISPTTotal21 Va en 51B si son Positivos. 
				If mC.Item("51B").Total < 0 Then mC.Item("51B").Total = 0
			End If

			' In a special period that is not also IsEspecial2, the regular tax concepts are
			' cleared, so this only has effect when it runs after the 51 routines.
			If mPERIODO.IsEspecial And mPERIODO.IsEspecial2 = False Then
				mC.Item("51A").Total = 0
				mC.Item("51").Total = 0
				mC.Item("IMP1").Total = 0
				mC.Item("CRED").Total = 0
			End If

		Catch ex As Exception
			MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Year-end adjustment in 51D applies only to a captured concept: Cap3 of 0 takes Cap1 as the
	''' total, and any other Cap3 sets a nominal 0.01. When not captured, the total is left
	''' unchanged.
	''' </summary>
	Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
		Try
			'=========================================================================================
			' 15/Ene/2021
			' AJUSTE ANUAL DE ISPT EN EL CONCEPTO 51D
			'=========================================================================================
			With mCONCEPTOS("51D")
				If .Capturado Then
					If .Cap3 = 0 Then
						.Total = .Cap1
					Else
						.Total = 0.01
					End If

				End If
			End With

		Catch ex As Exception
			MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
		End Try
	End Function

End Class
