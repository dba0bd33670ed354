' Computes payroll concept amounts for one worker and period by reading and writing items of the
' shared mCONCEPTOS collection by key; a captured item (Capturado) usually has its Cap1 value
' replace the formula. Simple concepts copy Cap1 into Total and split it into Exento and Gravado.
' The tax methods look up tax tables for a monthly base, subtract month-to-date amounts held in
' mANUALES, scale the result to the current period and split the net into 51 or 51A. Some methods
' read totals that others write, such as 45 in d_53 and 16, 21, 29, 30, 890Z and 590Z in
' d_51x_REGLAMENTO_86_, so a reader sees the writer's result only if the writer ran first. Errors
' raised inside the Try blocks are shown in a message box and not rethrown, and any totals already
' written stay in place.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.PRO_GLOBAL
Imports System.Data.OleDb
Imports System.Xml.XPath
Imports System.Xml.Schema
Imports System.Security.Permissions

Partial Public Class CLS_ZENROZO
	Implements I_FORMULARIO
	'45A
	Public Function p_45A_ValesDespensaFijos( _
	ByVal mTRABAJADOR As CLS_TRABAJADORc, _
	ByVal mPERIODO As CLS_PERIODO, _
	ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
	ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
	ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
	ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			'************************************************************************************************************************
			With mCONCEPTOS
				Dim Max_Uma As Double
				' IIf returns Object and evaluates both branches, hence the CDbl; the daily UMA is
				' used when 45A.AplicaUma is "SI", otherwise the daily minimum wage, and times
				' 30.4 it gives a monthly cap.
				Max_Uma = CDbl(IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30.4
				' The monthly cap is prorated to the days paid. Example: a daily value of 100
				' gives 3040; 3040 / 30 × 15 days gives 1520.
				Max_Uma = Max_Uma / 30 * (.Item("DNOM").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)
				' Only a captured amount in a month-start period is processed; otherwise 45A, 69
				' and EX45A keep whatever values they already hold.
				If .Item("45A").Capturado And mPERIODO.IsMesInicio Then
					.Item("45A").Total = .Item("45A").Cap1
					' Concept 69 receives the same captured amount as 45A.
					.Item("69").Total = .Item("45A").Cap1
					' The exempt part is capped at the prorated limit. Example: a total of 2000
					' against a cap of 1520 gives Exento 1520 and Gravado 480.
					If .Item("45A").Total > Max_Uma Then
						.Item("45A").Exento = Max_Uma
						.Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
					Else
						' At or under the cap the whole amount is exempt and Gravado comes out 0.
						.Item("45A").Exento = .Item("45A").Total
						.Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
					End If
					' EX45A mirrors the exempt part so other calculations can read it as a concept
					' total.
					.Item("EX45A").Total = .Item("45A").Exento
				End If
			End With
			'************************************************************************************************************************
		Catch ex As Exception
			MessageBox.Show("p_45A_ValesDespensaFijos : " & ex.Message)
		End Try
	End Function
	'46
	Public Function p_46_SUBSIDIO_POR_INCAP_( _
 ByVal mTRABAJADOR As CLS_TRABAJADORc, _
 ByVal mPERIODO As CLS_PERIODO, _
 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			'************************************************************************************************************************
			With mCONCEPTOS
				' When 46 is not captured, its existing Total is kept and only the split below is
				' recomputed.
				If .Item("46").Capturado Then
					.Item("46").Total = .Item("46").Cap1
				End If
				' No part is exempt, so Gravado always equals Total.
				.Item("46").Exento = 0
				.Item("46").Gravado = .Item("46").Total - .Item("46").Exento
			End With
			'************************************************************************************************************************
		Catch ex As Exception
			MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Computes concept 16. Cap1 is read as a number of days paid at the worker's daily salary, and
	''' Cap2 is read as a direct amount used when Cap1 is 0.
	''' </summary>
	Public Function p_16_DEVOLUCION_FONACOT_( _
  ByVal mTRABAJADOR As CLS_TRABAJADORc, _
  ByVal mPERIODO As CLS_PERIODO, _
  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

		Try
			'************************************************************************************************************************
			With mTRABAJADOR
				With mCONCEPTOS
					If .Item("16").Capturado Then
						If .Item("16").Cap1 <> 0 Then
							' Example: Cap1 of 3 days and SueldoDiario of 400 give a Total of
							' 1200.
							.Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
						Else
							.Item("16").Total = .Item("16").Cap2
						End If
					End If
					' Both paths and the uncaptured case leave the whole Total taxed.
					' d_51x_REGLAMENTO_86_ later reads this Total.
					.Item("16").Exento = 0
					.Item("16").Gravado = .Item("16").Total
				End With
			End With
			'************************************************************************************************************************
		Catch ex As Exception
			MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
		End Try
	End Function
	Public Function p_890Z_AJUSTE_( _
  ByVal mTRABAJADOR As CLS_TRABAJADORc, _
  ByVal mPERIODO As CLS_PERIODO, _
  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

		Try
			'************************************************************************************************************************
			With mCONCEPTOS
				' Only Total is set here, from Cap1 when captured. d_51D_AjusteAnualIspt can also
				' write this Total directly from a captured 51D.
				If .Item("890Z").Capturado Then
					.Item("890Z").Total = .Item("890Z").Cap1
				End If
			End With
			'************************************************************************************************************************
		Catch ex As Exception
			MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
		End Try
	End Function
	Public Function d_590Z_AJUSTE_( _
 ByVal mTRABAJADOR As CLS_TRABAJADORc, _
 ByVal mPERIODO As CLS_PERIODO, _
 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

		Try
			'************************************************************************************************************************
			With mCONCEPTOS
				' Only Total is set, from Cap1 when captured. d_51D_AjusteAnualIspt can also write
				' this Total from a positive captured 51D.
				If .Item("590Z").Capturado Then
					.Item("590Z").Total = .Item("590Z").Cap1
				End If
			End With
			'************************************************************************************************************************
		Catch ex As Exception
			MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
		End Try
	End Function

	Public Function p_50_AJUSTE_SUELDOS_NETOS_( _
 ByVal mTRABAJADOR As CLS_TRABAJADORc, _
 ByVal mPERIODO As CLS_PERIODO, _
 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				' A captured amount replaces Total; otherwise the existing Total is kept. Either
				' way the whole amount is taxed.
				If .Item("50").Capturado Then
					.Item("50").Total = .Item("50").Cap1
				End If
				.Item("50").Exento = 0
				.Item("50").Gravado = .Item("50").Total - .Item("50").Exento
			End With
			'************************************************************************************************************************
		Catch ex As Exception
			MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_ : " & ex.Message)
		End Try
	End Function

	Public Function d_53_VALES_DESPENSA_( _
  ByVal mTRABAJADOR As CLS_TRABAJADORc, _
  ByVal mPERIODO As CLS_PERIODO, _
  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

		Try
			'************************************************************************************************************************
			With mCONCEPTOS
				' A captured 53 overwrites both 53 and 45 with Cap1, keeping the two concepts
				' equal.
				If .Item("53").Capturado Then

					.Item("53").Total = .Item("53").Cap1
					.Item("45").Total = .Item("53").Cap1

				Else
					' When 53 is not captured it copies 45, so 45 must already hold its value for
					' this period.
					.Item("53").Total = .Item("45").Total
				End If
			End With
			'************************************************************************************************************************
		Catch ex As Exception
			MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Computes the period's income tax by days: it projects month-to-date taxable perceptions to a
	''' full month, taxes that monthly base, subtracts tax already charged this month, and keeps
	''' only the share for the days of this period. The employment credit is handled the same way.
	''' At month end a negative tax can become a refund in 800 when the worker allows it.
	''' </summary>
	Public Overridable Function d_51_ISPT_( _
	   ByVal mTRABAJADOR As CLS_TRABAJADORc, _
	   ByVal mPERIODO As CLS_PERIODO, _
	   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
	   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

		Try

			'************************************************************************************************************************
			With mTRABAJADOR
				With mPERIODO
					With mANUALES
						With mCONCEPTOS
							'==================================================================================================================================================
							Dim mDiasProyectados As Double = gPARAMS02.DiasProyecta
							Dim Alfa, Exced, ImpMrIng, DifMrIng, CredSub As Double
							Dim DiasTrab As Double
							Dim DiasTrabAcum As Double
							Dim SaldoProPercep As Double
							'==================================================================================================================================================
							'************************************************************************************************************************
							DiasTrab = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total
							' Days in DAUS are subtracted from this period's day count.
							DiasTrab = DiasTrab - .Item("DAUS").Total
							' The same day concepts are taken from the month-to-date
							' accumulations. Together with the current days they form the divisor
							' used for projection.
							DiasTrabAcum = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DIASC").AcumuladoMensual
							DiasTrabAcum -= mANUALES.Item("DAUS").AcumuladoMensual

							Dim DiasPropncCF As Double
							DiasPropncCF = DiasTrab + DiasTrabAcum
							'************************************************************************************************************************
							If .Item("PGR1").Total + .Item("PSGR").Total > 0.0 Or .Item("PGR1").Capturado Then
								'SE PAGARON COMISIONES Y CALCULA ISR = EXCEDENTE*% + CUOTA FIJA Y LUEGO SE RESTA EL ISR CALCULADO POR REALIZAR ESTE CALCULO
								SaldoProPercep = mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANUALES.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total
								' Month-to-date perceptions are projected to DiasProyecta days.
								' Example: 6000 over 15 days with DiasProyecta 30.4 gives 6000 /
								' 15 x 30.4 = 12160. With a zero day count the sum is not
								' projected and is used as it is.
								If DiasPropncCF <> 0.0 Then SaldoProPercep = SaldoProPercep / DiasPropncCF * mDiasProyectados

								' A captured PGR1 discards the projected figure, and Cap1 becomes
								' the monthly base as is. It also overwrites PGR1.Total for any
								' later reader.
								If .Item("PGR1").Capturado Then
									.Item("PGR1").Total = .Item("PGR1").Cap1
									SaldoProPercep = .Item("PGR1").Total
								End If

								Dim oTABs1 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(SaldoProPercep)
								Dim oTABs2 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(SaldoProPercep)
								Dim oTABs3 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(SaldoProPercep)
								' Only table 113 feeds the tax: LimiteInferior is the lower bound
								' of the bracket, CuotaFija the fixed fee and Excedente the
								' percent applied above the bound.
								Alfa = oTABs1.LimiteInferior
								Exced = oTABs1.CuotaFija
								Dim Porc As Double = oTABs1.Excedente() / 100.0

								' Example: a base of 12160, a lower bound of 10000, 20 percent and
								' a fixed fee of 1000 give 2160 × 0.2 + 1000 = 1432.
								ImpMrIng = ((SaldoProPercep - Alfa) * Porc) + Exced

								' Tax already charged this month is subtracted, and the remainder
								' becomes a daily amount times this period's days. Example: (1432
								' − 500) / 30.4 × 15 ≈ 459.87.
								ImpMrIng = ImpMrIng - mANUALES.Item("IMP1").AcumuladoMensual
								ImpMrIng = (ImpMrIng / mDiasProyectados) * DiasTrab
								.Item("IMP1").Total = ImpMrIng

								' A captured IMP1 replaces the computed tax but keeps the steps
								' above for CRED.
								If .Item("IMP1").Capturado Then
									.Item("IMP1").Total = .Item("IMP1").Cap1
								End If

								' The subsidy concept is zeroed in this branch; only CRED carries
								' the credit.
								.Item("SUBS").Total = 0

								' The credit is the fixed fee from table 115, reduced by credit
								' already given this month and prorated by the same days as the
								' tax.
								CredSub = oTABs3.CuotaFija
								CredSub -= mANUALES.Item("CRED").AcumuladoMensual
								CredSub = (CredSub / mDiasProyectados) * DiasTrab
								.Item("CRED").Total = CredSub
								If .Item("CRED").Capturado Then .Item("CRED").Total = .Item("CRED").Cap1

							Else
								' With no taxable perceptions and no captured PGR1, tax and credit
								' are zeroed. A captured IMP1 or CRED is not applied on this path.
								.Item("IMP1").Total = 0.0
								.Item("SUBS").Total = 0.0
								.Item("CRED").Total = 0.0
							End If

							' A positive net goes to 51 and a negative net to 51A, keeping its
							' minus sign. A net of exactly 0 clears both.
							DifMrIng = .Item("IMP1").Total - .Item("CRED").Total
							If DifMrIng > 0.0 Then
								.Item("51").Total = DifMrIng
								.Item("51A").Total = 0.0
							Else
								.Item("51").Total = 0.0
								.Item("51A").Total = DifMrIng
							End If
							'************************************************************************************************************************
							'CALCULA LA DEVOLUCION O DESCUENTO DEL ISR EN LA SEGUNDA PARTE QUINCENA
							If mPERIODO.IsMesFin And .Item("PERC").Total > 0.0 Then
								' The calendar days of the month holding FechaInicial, from 28 to
								' 31, divide the credit in the refund branch.
								Dim DiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
								Dim SaldoDiasProy As Double = 0.0
								If True Then
									SaldoDiasProy += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total
									' DINCAP is taken as an absolute value, so 2 and −2 both
									' remove 2 days. DIASC, counted in DiasTrab, is left out of
									' this total.
									SaldoDiasProy -= .Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total)
									' Month-to-date days are added with the same rules, giving the
									' days covered by the whole month so far.
									SaldoDiasProy += mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
									SaldoDiasProy -= mANUALES.Item("DAUS").AcumuladoMensual + IIf(mANUALES.Item("DINCAP").AcumuladoMensual < 0, mANUALES.Item("DINCAP").AcumuladoMensual * -1, mANUALES.Item("DINCAP").AcumuladoMensual)

								End If

								'SE CALCULA EN UNIDAD DE MEDIDA DIA Y LUEGO SE MULTIPLICA POR LOS DIAS DEL MES PARA DEVOLVER ISR
								'***************************************************************************************************
								If mTRABAJADOR.Aplica_Dev_ISR And .Item("IMP1").Total < 0.0 Then

									' A negative tax becomes a positive refund in 800, and 51A
									' becomes the credit per calendar day over the month's days,
									' made negative. Example: CRED 300, 30 days in the month and
									' 28 covered days give 51A = −280.
									.Item("800").Total = (.Item("IMP1").Total) * (-1)
									.Item("51").Total = 0
									.Item("51A").Total = (.Item("CRED").Total) / DiasMes * (SaldoDiasProy) * (-1)

									'Se igualan para que quede en equilibrio y en ceros el ISR
									If .Item("PERC").Total <= 0.0 Then
										.Item("IMP1").Total = 0.0
										.Item("CRED").Total = 0.0
										.Item("800").Total = 0.0
									End If
								ElseIf mTRABAJADOR.Aplica_Dev_ISR = False And .Item("IMP1").Total < 0.0 Then
									' When the worker does not take refunds, a negative tax clears
									' tax, credit and both net concepts. A tax of 0 or more skips
									' both branches and keeps the earlier split.
									.Item("IMP1").Total = 0.0
									.Item("CRED").Total = 0.0
									.Item("51").Total = 0.0
									.Item("51A").Total = 0.0
								End If
							End If
							'************************************************************************************************************************
							If .Item("51").Capturado Then
								' Captured 51 or 51A overrides every result above, including the
								' month-end branch. If both are captured, 51A wins because it runs
								' last and zeroes 51.
								.Item("51").Total = .Item("51").Cap1
								.Item("51A").Total = 0.0
							End If

							If .Item("51A").Capturado Then
								.Item("51").Total = 0.0
								.Item("51A").Total = .Item("51A").Cap1
							End If
							'************************************************************************************************************************
						End With
					End With
				End With
			End With
			'************************************************************************************************************************
		Catch ex As Exception
			MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Computes the period's tax by spreading the month's projected tax evenly over the pay
	''' sequences still left in the month, including the current one, after tax and credit already
	''' charged this month are subtracted.
	''' </summary>
	Public Overridable Function d_51_ISPT_Proyecta( _
		  ByVal mTRABAJADOR As CLS_TRABAJADORc, _
		  ByVal mPERIODO As CLS_PERIODO, _
		  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
		  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

		Try

			'************************************************************************************************************************
			With mTRABAJADOR
				With mPERIODO
					With mANUALES
						With mCONCEPTOS
							'==================================================================================================================================================
							Dim Alfa, Exced, ImpMrIng, DifMrIng, CredSub As Double
							Dim SaldoProPercep As Double
							' Counts the pay sequences left in the month including the current
							' one. Example: 2 sequences with the current one the first give 2.
							Dim SecRestantes As Integer

							Dim oTAB_IMP1 As CLS_TABLAS_IMPUESTOS
							Dim oTAB_CRED As CLS_TABLAS_IMPUESTOS
							'==================================================================================================================================================

							'************************************************************************************************************************
							SecRestantes = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
							' Keeps the divisor at least 1 so the divisions below never use zero
							' or a negative count.
							If SecRestantes <= 0 Then : SecRestantes = 1 : End If

							If .Item("PGR1").Capturado Then
								.Item("PGR1").Total = .Item("PGR1").Cap1
								SaldoProPercep = .Item("PGR1").Total
							Else
								' The current PGR1 is assumed to repeat in each remaining
								' sequence. Example: 5000 × 2 + 0 accumulated gives 10000, and in
								' the second sequence 5000 × 1 + 5000 also gives 10000. PSGR is
								' not included here.
								SaldoProPercep = .Item("PGR1").Total * SecRestantes + mANUALES.Item("PGR1").AcumuladoMensual
							End If

							' The test uses PGR1.Total after a possible capture override, so a
							' captured PGR1 of 0 zeroes tax and credit.
							If .Item("PGR1").Total > 0 Then

								oTAB_IMP1 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(SaldoProPercep)

								Dim oTAB_SUB1 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(SaldoProPercep)

								oTAB_CRED = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(SaldoProPercep)

								If .Item("IMP1").Capturado Then
									.Item("IMP1").Total = .Item("IMP1").Cap1
								Else
									Alfa = oTAB_IMP1.LimiteInferior
									Exced = oTAB_IMP1.CuotaFija
									Dim Porc As Double = oTAB_IMP1.Excedente() / 100.0
									ImpMrIng = ((SaldoProPercep - Alfa) * Porc) + Exced

									' The monthly tax minus the tax already charged this month is
									' the amount still owed across the remaining sequences.
									.Item("IMP1").Total = ImpMrIng - mANUALES.Item("IMP1").AcumuladoMensual
								End If

								'***************************************************************************************************************************
								If .Item("CRED").Capturado Then
									.Item("CRED").Total = .Item("CRED").Cap1
								Else
									CredSub = oTAB_CRED.CuotaFija
									' Credit is the table-115 fixed fee minus credit already given
									' this month.
									.Item("CRED").Total = CredSub - mANUALES.Item("CRED").AcumuladoMensual
								End If
								'***************************************************************************************************************************

								.Item("IMP1").Total = .Item("IMP1").Total / SecRestantes
								.Item("CRED").Total = .Item("CRED").Total / SecRestantes

							Else
								' Without taxable perceptions, tax, credit and subsidy are all
								' zeroed.
								.Item("IMP1").Total = 0.0
								.Item("CRED").Total = 0.0
								.Item("SUBS").Total = 0.0
							End If


							' A positive net goes to 51 and a negative net to 51A. A net of exactly 0
							' clears both.
							DifMrIng = .Item("IMP1").Total - .Item("CRED").Total
							If DifMrIng > 0.0 Then
								.Item("51").Total = DifMrIng
								.Item("51A").Total = 0.0
							Else
								.Item("51").Total = 0.0
								.Item("51A").Total = DifMrIng
							End If
							'************************************************************************************************************************

							'************************************************************************************************************************
							If .Item("51").Capturado Then
								' Captured 51 or 51A replace the computed net. If both are
								' captured, 51A is applied last and wins.
								.Item("51").Total = .Item("51").Cap1
								.Item("51A").Total = 0.0
							End If
							If .Item("51A").Capturado Then
								.Item("51A").Total = .Item("51A").Cap1
								.Item("51").Total = 0.0
							End If
							'************************************************************************************************************************
						End With
					End With
				End With
			End With
			'************************************************************************************************************************
		Catch ex As Exception
			MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Passes every argument, including Operacion, unchanged to CalculaISRNominaIncisoCMixto and
	''' only adds the message-box error handling.
	''' </summary>
	Public Overridable Function d_51_ISPT_ProyectaSUBSMen( _
	 ByVal mTRABAJADOR As CLS_TRABAJADORc, _
	 ByVal mPERIODO As CLS_PERIODO, _
	 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
	 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
		Try

			CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)

		Catch ex As Exception
			MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Passes the worker, period and concepts to CalculaISRNominaSegunTabla, adding only the
	''' message-box error handling.
	''' </summary>
	Public Overridable Function d_51_ISPT_SegunTabla( _
 ByVal mTRABAJADOR As CLS_TRABAJADORc, _
 ByVal mPERIODO As CLS_PERIODO, _
 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

		Try
			Call CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

		Catch ex As Exception
			MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
		End Try
	End Function
	Public Function d_51C_ISR_INDEM_( _
 ByVal mTRABAJADOR As CLS_TRABAJADORc, _
 ByVal mPERIODO As CLS_PERIODO, _
 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			'************************************************************************************************************************
			With mCONCEPTOS
				' A captured amount replaces Total. Exento and Gravado are both zeroed whether it
				' is captured or not.
				If .Item("51C").Capturado Then
					.Item("51C").Total = .Item("51C").Cap1
				End If
				.Item("51C").Exento = 0
				.Item("51C").Gravado = 0
			End With
			'************************************************************************************************************************
		Catch ex As Exception
			MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
		End Try
	End Function
	Public Function d_51D_ISR_AJUSTE_ANUAL_( _
	  ByVal mTRABAJADOR As CLS_TRABAJADORc, _
	  ByVal mPERIODO As CLS_PERIODO, _
	  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
	  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
	  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
	  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

		Try
			'************************************************************************************************************************
			With mCONCEPTOS
				' A captured amount replaces Total, and Exento and Gravado are zeroed in all
				' cases.
				If .Item("51D").Capturado Then
					.Item("51D").Total = .Item("51D").Cap1
				End If
				.Item("51D").Exento = 0
				.Item("51D").Gravado = 0
			End With
			'************************************************************************************************************************
		Catch ex As Exception
			MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
		End Try

	End Function



	''' <summary>
	''' Computes tax on irregular payments marked with Reglamento 86 using a marginal rate. Each
	''' amount is turned into a monthly share, tax on salary plus share minus tax on salary alone
	''' gives a rate per unit of share, and that rate is applied to the whole amount. The results
	''' for 30, 21, 29 and 16 add up into 51B.
	''' </summary>
	Public Function d_51x_REGLAMENTO_86_( _
 ByVal mTRABAJADOR As CLS_TRABAJADORc, _
 ByVal mPERIODO As CLS_PERIODO, _
 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

		' oIMP holds the tax on salary alone and is the subtrahend each time. oIMP_P is reused for
		' 21, 29 and 16, and its ISPT is read right after each recalculation.
		Dim oIMP As New CLS_IMPUESTOS
		Dim oIMP1 As New CLS_IMPUESTOS
		Dim oIMP_P As New CLS_IMPUESTOS

		Try

			With mCONCEPTOS

				Dim DiasBase, MrIng As Double, ISPT_MrIng As Double
				Dim ISPTx As Double
				Dim Coef As Double

				Dim Periodicidad As Integer = 30
				' Despite the name, DiasBase is an amount: the daily salary times 30, the monthly
				' salary that the tax is compared against.
				DiasBase = mTRABAJADOR.SueldoDiario * Periodicidad
				oIMP.CalculoReglamento113SinSubsEmp_(DiasBase)

				'ISR INDEMNzCION_________________________________________________
				Dim ISPT_INDEM As Double
				If .Item("30").Reglamento = 86 Then
					' A captured 51B takes Cap1 as the indemnity tax; the same captured value
					' later replaces the whole 51B sum.
					If .Item("51B").Capturado Then
						ISPT_INDEM = .Item("51B").Cap1
					Else
						Dim Indem8 As Double, Indem86 As Double
						' Only the non-exempt part of 30 is taxed. Example: 36500 taxable gives a
						' share of 36500 / 365 × 30 = 3000.
						Indem8 = .Item("30").Total - .Item("EX30").Total
						MrIng = Indem8 / 365 * Periodicidad
						ISPT_MrIng = DiasBase + MrIng
						oIMP1.CalculoReglamento113SinSubsEmp_(ISPT_MrIng)
						ISPTx = oIMP1.ISPT - oIMP.ISPT
						If MrIng <> 0 Then
							' Example: with DiasBase 9000, if tax on 12000 minus tax on 9000 is
							' 600, Coef is 0.2 and the indemnity tax is 36500 × 0.2 = 7300. A zero
							' share skips the division.
							Coef = ISPTx / MrIng
							Indem86 = Indem8 * Coef
							ISPT_INDEM = Indem86
						Else
							ISPT_INDEM = 0.0
						End If

						' A nonzero Cap1 in 890Z or 590Z, together with either being captured,
						' cancels the indemnity tax.
						If (.Item("890Z").Capturado Or .Item("590Z").Capturado) And (.Item("890Z").Cap1 <> 0 Or .Item("590Z").Cap1 <> 0) Then
							ISPT_INDEM = 0.0
						End If
					End If
				Else
					ISPT_INDEM = 0.0
				End If
				'END ISR INDEMNzCION_____________________________________________

				'ISR PRIMA DOMINICAL_____________________________________________
				Dim ISPT_PRIMDO As Double
				If .Item("21").Reglamento = 86 Then
					Dim PRIMDO8 As Double, PRIMDO86 As Double
					' As with 30, only the part of 21 above its exempt EX21 is taxed.
					PRIMDO8 = .Item("21").Total - .Item("EX21").Total
					MrIng = PRIMDO8 / 365 * Periodicidad
					ISPT_MrIng = DiasBase + MrIng
					oIMP_P.CalculoReglamento113SinSubsEmp_(ISPT_MrIng)
					ISPTx = oIMP_P.ISPT - oIMP.ISPT
					If MrIng <> 0 Then
						Coef = ISPTx / MrIng
						PRIMDO86 = PRIMDO8 * Coef
						ISPT_PRIMDO = PRIMDO86
					Else
						ISPT_PRIMDO = 0.0
					End If
				Else
					ISPT_PRIMDO = 0.0
				End If
				'END ISR PRIMA DOMINICAL_________________________________________

				'ISR BONOS (JERARQUICOS)_________________________________________
				Dim ISPT_BONOS As Double
				If .Item("29").Reglamento = 86 Then
					Dim Bonos8 As Double, Bonos86 As Double
					' Concept 29 is taxed in full with no exempt part subtracted.
					Bonos8 = .Item("29").Total
					MrIng = Bonos8 / 365 * Periodicidad
					ISPT_MrIng = DiasBase + MrIng
					oIMP_P.CalculoReglamento113SinSubsEmp_(ISPT_MrIng)
					ISPTx = oIMP_P.ISPT - oIMP.ISPT
					If MrIng <> 0 Then
						Coef = ISPTx / MrIng
						Bonos86 = Bonos8 * Coef
						ISPT_BONOS = Bonos86
					Else
						ISPT_BONOS = 0.0
					End If
				Else
					ISPT_BONOS = 0.0
				End If
				'END ISR BONOS___________________________________________________

				'ISR AGUINALDO___________________________________________________
				Dim ISPT_AGUIL As Double
				If .Item("16").Reglamento = 86 Then
					Dim Aguil8 As Double, Aguil86 As Double
					' Concept 16 is also taxed in full; its Total is the one
					' p_16_DEVOLUCION_FONACOT_ sets when that ran earlier.
					Aguil8 = .Item("16").Total
					MrIng = Aguil8 / 365 * Periodicidad
					ISPT_MrIng = DiasBase + MrIng
					oIMP_P.CalculoReglamento113SinSubsEmp_(ISPT_MrIng)
					ISPTx = oIMP_P.ISPT - oIMP.ISPT
					If MrIng <> 0 Then
						Coef = ISPTx / MrIng
						Aguil86 = Aguil8 * Coef
						ISPT_AGUIL = Aguil86
					Else
						ISPT_AGUIL = 0.0
					End If
				Else
					ISPT_AGUIL = 0.0
				End If
				'END ISR AGUINALDO_______________________________________________

				If .Item("51B").Capturado Then
					.Item("51B").Total = .Item("51B").Cap1
				Else
					' The four taxes are summed and a negative sum is floored at 0.
					.Item("51B").Total = ISPT_INDEM + ISPT_PRIMDO + ISPT_BONOS + ISPT_AGUIL
					If .Item("51B").Total < 0 Then
						.Item("51B").Total = 0.0
					End If
				End If

				' In a period that is special but not special2, the regular tax concepts are
				' cleared, whatever earlier methods wrote to them.
				If mPERIODO.IsEspecial And mPERIODO.IsEspecial2 = False Then
					.Item("51A").Total = 0.0
					.Item("51").Total = 0.0
					.Item("IMP1").Total = 0.0
					.Item("CRED").Total = 0.0
				End If

			End With

			'************************************************************************************************************************

		Catch ex As Exception
			MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Turns a captured annual adjustment in 51D into an ordinary adjustment. A negative Cap1 goes
	''' to 890Z as a positive amount, a positive one goes to 590Z, and 0 writes neither. Example:
	''' Cap1 of −250 sets the 890Z Total to 250.
	''' </summary>
	Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
	   ByVal mPERIODO As CLS_PERIODO, _
	   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
		   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
		   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
		   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			With mCONCEPTOS
				With .Item("51D")
					If .Capturado Then
						If .Cap1 <> 0 Then
							If .Cap1 < 0 Then
								mCONCEPTOS.Item("890Z").Total = .Cap1 * (-1)
							ElseIf .Cap1 > 0 Then
								mCONCEPTOS.Item("590Z").Total = .Cap1
							End If
						End If
						' 51D is then emptied and marked not captured, so a second run changes
						' nothing and d_51D_ISR_AJUSTE_ANUAL_ keeps its existing Total instead of
						' taking Cap1. Gravado is not reset here.
						mCONCEPTOS.Item("51D").Cap1 = 0 : mCONCEPTOS.Item("51D").Cap2 = 0 : mCONCEPTOS.Item("51D").Cap3 = 0
						mCONCEPTOS.Item("51D").Total = 0 : mCONCEPTOS.Item("51D").Exento = 0 : mCONCEPTOS.Item("51D").Capturado = False
					End If
				End With
				'************************************************************************************************************************
			End With
		Catch ex As Exception
			MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
		End Try
	End Function

End Class
