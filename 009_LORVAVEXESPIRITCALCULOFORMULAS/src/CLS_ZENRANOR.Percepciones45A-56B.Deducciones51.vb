' Calculates payroll perception and withholding concepts for one worker in one period, writing
' each result into the Total, Exento and Gravado fields of entries in the concepts collection,
' looked up by code. The perception methods copy a captured amount or a salary-based amount into
' their own entry and add it to the PGR1 Total, and the tax methods read that PGR1 Total as the
' taxable base, so the perceptions must run before any tax method in the same pass. The tax
' variants look up bracket rows by a projected or accumulated taxable amount, compute tax and
' credit, and split the net into 51 when positive or 51A when negative. Most steps then let a
' manually captured Cap1, Cap2 or Cap3 replace the computed figure. Every method shows an
' exception's message in a MessageBox and swallows it, so entries written before the failure keep
' their values.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.CONSOFTLOGIC.BUSINESS
Imports LORVAVEX.ESPIRIT.CONSOFTLOGIC.BUSINESS.PERIODO

Partial Public Class CLS_ZENRANOR
	Implements I_FORMULARIO

	''' <summary>
	''' Total is set only from Cap1 and only when the entry is marked Capturado; otherwise it stays
	''' 0 and adds nothing to PGR1.
	''' </summary>
	Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			With mCONCEPTOS
				' Reset first so a worker without a capture contributes 0 rather than a Total left
				' from an earlier calculation.
				.Item("45A").Total = 0
				If .Item("45A").Capturado Then
					.Item("45A").Total = .Item("45A").Cap1
				End If

				' Adds to the running taxable base that the d_51 methods read later, so this call
				' must come before them.
				.Item("PGR1").Total += .Item("45A").Total

				' With Exento forced to 0, Gravado always equals Total.
				.Item("45A").Exento = 0
				.Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

			End With

		Catch ex As Exception
			' The message is shown and the exception swallowed; the function returns Nothing
			' either way.
			MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Picks the first capture field that evaluates as true (non-zero when numeric): Cap1 counts
	''' days paid at 0.4 of SueldoDiario, Cap2 counts days at the full SueldoDiario, and Cap3 is a
	''' fixed amount. For example, SueldoDiario 500 and Cap1 3 give 500 * 0.4 * 3 = 600.
	''' </summary>
	Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				' Total is not reset here, so when no capture field is true the entry keeps
				' whatever Total it already held, and that value is still added to PGR1.
				If .Item("46").Cap1 Then
					.Item("46").Total = (mTRABAJADOR.SueldoDiario * 0.4) * .Item("46").Cap1
				ElseIf .Item("46").Cap2 Then
					.Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2
				ElseIf .Item("46").Cap3 Then
					.Item("46").Total = .Item("46").Cap3
				End If
				' The 46 Total, whatever branch produced it, is added to PGR1 and is fully taxable
				' because Exento is 0.
				.Item("PGR1").Total += .Item("46").Total
				.Item("46").Exento = 0
				.Item("46").Gravado = .Item("46").Total - .Item("46").Exento

			End With
		Catch ex As Exception
			MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Copies the first true capture field, Cap1 before Cap2 before Cap3, straight into Total with
	''' no salary factor, then adds it to PGR1 as fully taxable.
	''' </summary>
	Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				' If none of the three is true, Total is not reset and its prior value is added to
				' PGR1.
				If .Item("50").Cap1 Then
					.Item("50").Total = .Item("50").Cap1
				ElseIf .Item("50").Cap2 Then
					.Item("50").Total = .Item("50").Cap2
				ElseIf .Item("50").Cap3 Then
					.Item("50").Total = .Item("50").Cap3
				End If
				.Item("PGR1").Total += .Item("50").Total
				.Item("50").Exento = 0
				.Item("50").Gravado = .Item("50").Total - .Item("50").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Works the same way as p_50: the first true capture field becomes Total, which is then added
	''' to PGR1 with Exento 0.
	''' </summary>
	Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			With mCONCEPTOS
				If .Item("56B").Cap1 Then
					.Item("56B").Total = .Item("56B").Cap1
				ElseIf .Item("56B").Cap2 Then
					.Item("56B").Total = .Item("56B").Cap2
				ElseIf .Item("56B").Cap3 Then
					.Item("56B").Total = .Item("56B").Cap3
				End If
				' The 56B amount is counted in the taxable base just like the other perceptions in
				' this class.
				.Item("PGR1").Total += .Item("56B").Total
				.Item("56B").Exento = 0
				.Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento
			End With

		Catch ex As Exception
			MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' For concepts 31 and 31A whose Reglamento is 86, estimates the extra tax their amount causes
	''' by taxing a 30-day salary with and without a slice of that amount, and stores the sum in the
	''' 51B Total, replacing any earlier value. Concepts with another Reglamento add 0.
	''' </summary>
	Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		'*************************************************************
		' PTU
		'*************************************************************

		Dim mCONCEPTOS_TMP As CLS_COLLECTION_CONCEPTOS
		Dim mNumDias As Double
		Dim mSueldoBase As Double
		Dim mIngresoExento As Double
		Dim mIngresoGravadoProyectado As Double
		Dim mSueldoBaseProyectado As Double

		Dim mIngresoTotalPTU As Double

		Dim mISPTExc As Double
		Dim mISPTNorma As Double
		Dim mISPTConPTU As Double

		Dim mFacIncrementoSueldo As Double
		Dim mAjuste As Double

		Dim mISPT1 As New CLS_IMPUESTOS
		Dim mISPT2 As New CLS_IMPUESTOS
		Dim mISPT3 As New CLS_IMPUESTOS

		Try
			mCONCEPTOS_TMP = mCONCEPTOS
			' mNumDias is computed from the period's start month, but the calculation below uses a
			' fixed 30-day salary base.
			mNumDias = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
			' A 30-day base keeps the result independent of the month length; for example,
			' SueldoDiario 500 gives 15000.
			mSueldoBase = mTRABAJADOR.SueldoDiario * 30

			mIngresoTotalPTU = 0

			' mISPT1 holds the tax on the base salary alone; it is the reference subtracted in
			' both blocks below.
			mISPT1.CalculoReglamento113SinSubsEmp_(mSueldoBase)

			'***********************
			' ISPT PTU 
			If mCONCEPTOS_TMP("31").Reglamento = 86 Then
				' The amount for 31 is its Total minus the EX31 Total. Example: 31 Total 4000 and
				' EX31 Total 350 give 3650.
				mIngresoExento = mCONCEPTOS_TMP("31").Total - mCONCEPTOS_TMP("EX31").Total
				' Spreads the amount over 365 days and takes a 30.4-day slice: 3650 / 365 * 30.4 =
				' 304, so the projected base becomes 15000 + 304 = 15304.
				mIngresoGravadoProyectado = (mIngresoExento / 365) * 30.4
				mSueldoBaseProyectado = mSueldoBase + mIngresoGravadoProyectado
				mISPT2.CalculoReglamento113SinSubsEmp_(mSueldoBaseProyectado)
				' mAjuste is the tax caused only by the added slice, because mISPT1 already covers
				' the base salary.
				mAjuste = (mISPT2.ISPT - mISPT1.ISPT)
				If mIngresoGravadoProyectado <> 0 Then
					' The per-peso rate of the slice is applied to the whole amount; if the slice
					' raises tax by 60, the rate is 60 / 304 and 3650 times it adds about 720.39.
					' A zero slice is skipped to avoid dividing by zero.
					mFacIncrementoSueldo = (mAjuste / mIngresoGravadoProyectado)
					mIngresoTotalPTU = mIngresoTotalPTU + (mIngresoExento * mFacIncrementoSueldo)
				Else
					mIngresoTotalPTU = mIngresoTotalPTU + 0
				End If
			Else
				mIngresoTotalPTU = mIngresoTotalPTU + 0
			End If

			'****************************
			If mCONCEPTOS_TMP("31A").Reglamento = 86 Then
				' Same steps for 31A, except that its whole Total is used with no exempt
				' deduction. mISPT2 is recalculated here, so the value from the 31 block is not
				' reused.
				mIngresoExento = mCONCEPTOS_TMP("31A").Total
				mIngresoGravadoProyectado = (mIngresoExento / 365) * 30.4
				mSueldoBaseProyectado = mSueldoBase + mIngresoGravadoProyectado
				mISPT2.CalculoReglamento113SinSubsEmp_(mSueldoBaseProyectado)
				mAjuste = (mISPT2.ISPT - mISPT1.ISPT)
				If mIngresoGravadoProyectado <> 0 Then
					mFacIncrementoSueldo = (mAjuste / mIngresoGravadoProyectado)
					mIngresoTotalPTU = mIngresoTotalPTU + (mIngresoExento * mFacIncrementoSueldo)
				Else
					mIngresoTotalPTU = mIngresoTotalPTU + 0
				End If
			Else
				mIngresoTotalPTU = mIngresoTotalPTU + 0
			End If

			'***************************************************************
			mCONCEPTOS_TMP("51B").Total = mIngresoTotalPTU
			'***************************************************************
		Catch ex As Exception
			MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
		End Try

	End Function

	''' <summary>
	''' Computes withholding in one pass from tax and subsidy tables named by the period's
	''' Tabla_Ispt, applied to the current PGR1 Total with no projection or accumulation. IMP1
	''' receives the tax, CRED receives the subsidy, and their difference goes to 51 or 51A.
	''' </summary>
	Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim mCONCEPTOS_TMP As CLS_COLLECTION_CONCEPTOS

		Dim mLimiteInferior As Double
		Dim mCuotaFija As Double
		Dim mPorcentajeExced As Double

		Dim mTotalGravado As Double
		Dim mISPT As Double
		Dim mSubsidio As Double
		Dim mISR As Double

		Try
			mCONCEPTOS_TMP = mCONCEPTOS

			' The base is whatever the perception methods have added to PGR1 before this call.
			mTotalGravado = mCONCEPTOS_TMP.Item("PGR1").Total

			mISPT = 0
			mSubsidio = 0

			' A zero or negative base skips both lookups, leaving tax and subsidy at 0 and so 51
			' and 51A untouched further down.
			If mTotalGravado > 0 Then
				mISPT = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, mTotalGravado)
				mSubsidio = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, mTotalGravado)
			End If

			'********************************************************
			mCONCEPTOS_TMP.Item("IMP1").Total = mISPT
			' Both results are stored before netting, so IMP1 and CRED show the gross figures even
			' when captures later replace 51 or 51A.
			mCONCEPTOS_TMP.Item("CRED").Total = mSubsidio

			mISR = 0
			' Example: tax 120 and subsidy 150 give -30.
			mISR = mCONCEPTOS_TMP.Item("IMP1").Total - mCONCEPTOS_TMP.Item("CRED").Total

			' A positive net goes to 51 and a negative net stays negative in 51A. When the net is
			' exactly 0 neither entry is written and both keep earlier values.
			If mISR > 0 Then
				'********************************************************
				mCONCEPTOS_TMP.Item("51").Total = mISR
				mCONCEPTOS_TMP.Item("51A").Total = 0
			ElseIf mISR < 0 Then
				'********************************************************
				mCONCEPTOS_TMP.Item("51").Total = 0
				mCONCEPTOS_TMP.Item("51A").Total = mISR
			End If

			' A captured 51 clears 51A and takes the first true capture field; if none is true,
			' the computed 51 stays.
			If mCONCEPTOS_TMP("51").Capturado Then
				mCONCEPTOS_TMP("51A").Total = 0
				If mCONCEPTOS_TMP("51").Cap1 Then
					mCONCEPTOS_TMP("51").Total = mCONCEPTOS_TMP("51").Cap1
				ElseIf mCONCEPTOS_TMP("51").Cap2 Then
					mCONCEPTOS_TMP("51").Total = mCONCEPTOS_TMP("51").Cap2
				ElseIf mCONCEPTOS_TMP("51").Cap3 Then
					mCONCEPTOS_TMP("51").Total = mCONCEPTOS_TMP("51").Cap3
				End If
			End If

			' Runs after the 51 capture, so when both are captured 51A wins and 51 ends at 0.
			If mCONCEPTOS_TMP("51A").Capturado Then
				mCONCEPTOS_TMP("51").Total = 0
				If mCONCEPTOS_TMP("51A").Cap1 Then
					mCONCEPTOS_TMP("51A").Total = mCONCEPTOS_TMP("51A").Cap1
				ElseIf mCONCEPTOS_TMP("51A").Cap2 Then
					mCONCEPTOS_TMP("51A").Total = mCONCEPTOS_TMP("51A").Cap2
				ElseIf mCONCEPTOS_TMP("51A").Cap3 Then
					mCONCEPTOS_TMP("51A").Total = mCONCEPTOS_TMP("51A").Cap3
				End If
			End If

		Catch ex As Exception
			' The worker's Clave is added to the message so the failing record can be found.
			MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Computes monthly withholding by projecting the taxable amount to a full month, applying
	''' table 113 for tax and table 115 for the credit, and then scaling back to the days in this
	''' payroll. On the period that ends the month, the amounts already withheld this month are
	''' subtracted instead of prorating. It needs the monthly accumulations (AcumuladoMensual) for
	''' PGR1, IMP1, CRED and the day concepts in mANUALES.
	''' </summary>
	Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
		Dim mCONCEPTOS_TMP As CLS_COLLECTION_CONCEPTOS
		Dim mPERIODO_TMP As CLS_PERIODO
		Dim mANUALES_TMP As CLS_COLLECTION_CONCEPTOS

		Dim mDiasProyeccion As Double

		Dim mLimiteInferior As Double
		Dim mCuotaFija As Double
		Dim mPorcentajeExced As Double

		Dim mLimiteInferior1 As Double
		Dim mCuotaFija1 As Double
		Dim mPorcentajeExced1 As Double

		Dim mTotalGravado As Double
		Dim mGravadoProyectado As Double

		Dim mISPT As Double
		Dim mSubsidio As Double
		Dim mCredito As Double
		Dim mISR As Double


		Dim mDiasNomina As Double
		Dim mDiasPago As Double
		Dim mAcumSEP As Double
		Dim mAcumDiasTrab As Double

		Try
			mCONCEPTOS_TMP = mCONCEPTOS
			mPERIODO_TMP = mPERIODO
			mANUALES_TMP = mANUALES

			' The number of days to project to comes from the global parameters, not from the
			' calendar.
			mDiasProyeccion = gPARAMS02.DiasProyecta

			' Payroll days are the sum of five day concepts in this run; month-to-date days add
			' three accumulated day concepts and are used only when scaling a negative 51A at
			' month end.
			mDiasNomina = mCONCEPTOS_TMP.Item("DVIG").Total + mCONCEPTOS_TMP.Item("DPEND").Total + mCONCEPTOS_TMP.Item("DVAC").Total + mCONCEPTOS_TMP.Item("DIASC").Total + mCONCEPTOS_TMP.Item("SEPD").Total
			mDiasPago = mANUALES_TMP.Item("DVIG").AcumuladoMensual + mANUALES_TMP.Item("DPEND").AcumuladoMensual + mANUALES_TMP.Item("DVAC").AcumuladoMensual
			mAcumDiasTrab = mDiasNomina + mDiasPago

			' With no taxable base, the Else branch zeroes IMP1, SUBS and CRED, so any netting
			' below works on zeros.
			If mCONCEPTOS_TMP.Item("PGR1").Total > 0 Then

				If mPERIODO_TMP.IsMesFin Then
					' At month end the base is the real month total, accumulated plus current,
					' with no projection.
					mGravadoProyectado = IIf(mDiasNomina > 0, mANUALES_TMP.Item("PGR1").AcumuladoMensual + mCONCEPTOS_TMP.Item("PGR1").Total, 0)
				Else
					' Mid-month, the month-to-date amount is turned into a daily rate and
					' multiplied by the projection days. Example: 7500 over 15 days with 30.4
					' gives 15200. IIf evaluates both branches, so the division runs even when
					' mDiasNomina is 0; only the 0 is kept.
					mGravadoProyectado = IIf(mDiasNomina > 0, ((mANUALES_TMP.Item("PGR1").AcumuladoMensual + mCONCEPTOS_TMP.Item("PGR1").Total) / mDiasNomina * mDiasProyeccion), 0)
				End If

				' A capture replaces both the PGR1 Total and the projected base, and the captured
				' value is taxed as a monthly amount without the day projection.
				If mCONCEPTOS_TMP.Item("PGR1").Cap1 Then
					mCONCEPTOS_TMP.Item("PGR1").Total = mCONCEPTOS_TMP.Item("PGR1").Cap1
					mGravadoProyectado = mCONCEPTOS_TMP.Item("PGR1").Total
				ElseIf mCONCEPTOS_TMP.Item("PGR1").Cap2 Then
					mCONCEPTOS_TMP.Item("PGR1").Total = mCONCEPTOS_TMP.Item("PGR1").Cap2
					mGravadoProyectado = mCONCEPTOS_TMP.Item("PGR1").Total
				ElseIf mCONCEPTOS_TMP.Item("PGR1").Cap3 Then
					mCONCEPTOS_TMP.Item("PGR1").Total = mCONCEPTOS_TMP.Item("PGR1").Cap3
					mGravadoProyectado = mCONCEPTOS_TMP.Item("PGR1").Total
				End If


				' Each lookup returns the bracket row for the projected base; rows from 113 and
				' 115 are used below.
				Dim mImpuestos113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mGravadoProyectado)
				Dim mImpuestos114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mGravadoProyectado)
				Dim mImpuestos115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mGravadoProyectado)

				mLimiteInferior = mImpuestos113.LimiteInferior
				mCuotaFija = mImpuestos113.CuotaFija
				mPorcentajeExced = (mImpuestos113.Excedente / 100)

				' Marginal formula: (base - lower limit) * rate + fixed fee. Example with a row of
				' lower limit 10000, rate 20 and fee 1000 on a base of 15200: 5200 * 0.20 + 1000 =
				' 2040.
				mISPT = (((mGravadoProyectado - mLimiteInferior) * mPorcentajeExced) + mCuotaFija)
				' Month end subtracts the IMP1 already withheld this month; mid-month scales back
				' to payroll days, for example 2040 / 30.4 * 15 = 1006.58.
				If mPERIODO_TMP.IsMesFin Then
					mISPT = mISPT - mANUALES_TMP.Item("IMP1").AcumuladoMensual
				Else
					mISPT = ((mISPT / mDiasProyeccion * mDiasNomina))
				End If

				mCONCEPTOS_TMP.Item("IMP1").Total = mISPT
				If mCONCEPTOS_TMP.Item("IMP1").Capturado Then
					If mCONCEPTOS_TMP.Item("IMP1").Cap1 Then
						mCONCEPTOS_TMP.Item("IMP1").Total = mCONCEPTOS_TMP.Item("IMP1").Cap1
					ElseIf mCONCEPTOS_TMP.Item("IMP1").Cap2 Then
						mCONCEPTOS_TMP.Item("IMP1").Total = mCONCEPTOS_TMP.Item("IMP1").Cap2
					ElseIf mCONCEPTOS_TMP.Item("IMP1").Cap3 Then
						mCONCEPTOS_TMP.Item("IMP1").Total = mCONCEPTOS_TMP.Item("IMP1").Cap3
					End If
				End If

				mCONCEPTOS_TMP.Item("SUBS").Total = 0
				mSubsidio = 0

				' The credit is the fixed amount of the 115 row, handled like the tax: net of this
				' month's CRED at month end, prorated by days otherwise.
				mCredito = mImpuestos115.CuotaFija
				If mPERIODO_TMP.IsMesFin Then
					mCredito = mCredito - mANUALES_TMP.Item("CRED").AcumuladoMensual
				Else
					mCredito = ((mCredito / mDiasProyeccion * mDiasNomina))
				End If

				mCONCEPTOS_TMP.Item("CRED").Total = mCredito
				' Unlike IMP1, these overrides do not check Capturado; any true capture field
				' replaces the computed credit.
				If mCONCEPTOS_TMP.Item("CRED").Cap1 Then
					mCONCEPTOS_TMP.Item("CRED").Total = mCONCEPTOS_TMP.Item("CRED").Cap1
				ElseIf mCONCEPTOS_TMP.Item("CRED").Cap2 Then
					mCONCEPTOS_TMP.Item("CRED").Total = mCONCEPTOS_TMP.Item("CRED").Cap2
				ElseIf mCONCEPTOS_TMP.Item("CRED").Cap3 Then
					mCONCEPTOS_TMP.Item("CRED").Total = mCONCEPTOS_TMP.Item("CRED").Cap3
				End If

			Else
				' Zeroing here keeps tax, subsidy and credit consistent when there is nothing
				' taxable.
				mCONCEPTOS_TMP.Item("IMP1").Total = 0
				mCONCEPTOS_TMP.Item("SUBS").Total = 0
				mCONCEPTOS_TMP.Item("CRED").Total = 0
			End If

			'********************************* 
			mISR = mCONCEPTOS_TMP.Item("IMP1").Total - (mCONCEPTOS_TMP.Item("SUBS").Total + mCONCEPTOS_TMP.Item("CRED").Total)

			' As in the other variants, a net of exactly 0 writes neither 51 nor 51A.
			If mISR > 0 Then
				'********************************************************
				mCONCEPTOS_TMP.Item("51").Total = mISR
				mCONCEPTOS_TMP.Item("51A").Total = 0
			ElseIf mISR < 0 Then
				'********************************************************
				mCONCEPTOS_TMP.Item("51").Total = 0
				mCONCEPTOS_TMP.Item("51A").Total = mISR
			End If

			' At month end a negative 51A is scaled by month-to-date days over projection days.
			' Example: -300 with 30 days and 30.4 gives -296.05.
			If mPERIODO_TMP.IsMesFin And mCONCEPTOS_TMP.Item("51A").Total < 0 Then
				mCONCEPTOS_TMP.Item("51A").Total = (mCONCEPTOS_TMP.Item("51A").Total / mDiasProyeccion * mAcumDiasTrab)
			End If

			' A negative IMP1 (more tax already withheld this month than is due) goes to 800 as a
			' positive amount, and both 51 and 51A are cleared. Example: IMP1 -50 sets 800 to 50.
			If mCONCEPTOS_TMP.Item("IMP1").Total < 0 Then
				mCONCEPTOS_TMP.Item("800").Total = mCONCEPTOS_TMP.Item("IMP1").Total * -1
				mCONCEPTOS_TMP.Item("51").Total = 0
				mCONCEPTOS_TMP.Item("51A").Total = 0
			End If


			' Captures are applied after the 800 step, so a captured 51 or 51A still takes effect
			' even when IMP1 was negative.
			If mCONCEPTOS_TMP.Item("51").Capturado Then
				mCONCEPTOS_TMP.Item("51A").Total = 0
				If mCONCEPTOS_TMP.Item("51").Cap1 Then
					mCONCEPTOS_TMP.Item("51").Total = mCONCEPTOS_TMP.Item("51").Cap1
				ElseIf mCONCEPTOS_TMP.Item("51").Cap2 Then
					mCONCEPTOS_TMP.Item("51").Total = mCONCEPTOS_TMP.Item("51").Cap2
				ElseIf mCONCEPTOS_TMP.Item("51").Cap3 Then
					mCONCEPTOS_TMP.Item("51").Total = mCONCEPTOS_TMP.Item("51").Cap3
				End If
			End If

			' Applied last, so a captured 51A wins over a captured 51.
			If mCONCEPTOS_TMP.Item("51A").Capturado Then
				mCONCEPTOS_TMP.Item("51").Total = 0
				If mCONCEPTOS_TMP.Item("51A").Cap1 Then
					mCONCEPTOS_TMP.Item("51A").Total = mCONCEPTOS_TMP.Item("51A").Cap1
				ElseIf mCONCEPTOS_TMP.Item("51A").Cap2 Then
					mCONCEPTOS_TMP.Item("51A").Total = mCONCEPTOS_TMP.Item("51A").Cap2
				ElseIf mCONCEPTOS_TMP.Item("51A").Cap3 Then
					mCONCEPTOS_TMP.Item("51A").Total = mCONCEPTOS_TMP.Item("51A").Cap3
				End If
			End If

		Catch ex As Exception
			MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Projects the month's taxable income by multiplying the current PGR1 Total by the payroll
	''' sequences left in the month and adding the month's accumulation, computes tax and credit on
	''' that total net of amounts already withheld this month, and spreads them evenly over the
	''' remaining sequences.
	''' </summary>
	Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
		Dim mCONCEPTOS_TMP As CLS_COLLECTION_CONCEPTOS
		Dim mPERIODO_TMP As CLS_PERIODO
		Dim mANUALES_TMP As CLS_COLLECTION_CONCEPTOS

		Dim mLimiteInferior As Double
		Dim mCuotaFija As Double
		Dim mPorcentajeExced As Double

		Dim mLimiteInferior1 As Double
		Dim mCuotaFija1 As Double
		Dim mPorcentajeExced1 As Double

		Dim mTotalGravado As Double
		Dim mGravadoProyectado As Double

		Dim mISPT As Double
		Dim mSubsidio As Double

		Dim mMesesTrab As Integer

		Dim mCredito As Double
		Dim mISR As Double

		Try
			mCONCEPTOS_TMP = mCONCEPTOS
			mPERIODO_TMP = mPERIODO
			mANUALES_TMP = mANUALES

			' Sequences left including the current one, with a floor of 1 so the later division
			' never divides by zero. Example: SecuenciasMes 2 and SecuenciaActual 1 give 2.
			mMesesTrab = mPERIODO_TMP.SecuenciasMes - mPERIODO_TMP.SecuenciaActual + 1
			If mMesesTrab <= 0 Then
				mMesesTrab = 1
			End If

			' A captured PGR1 uses only Cap1, which becomes both the Total and the monthly base
			' with no projection.
			If mCONCEPTOS_TMP.Item("PGR1").Capturado Then
				mCONCEPTOS_TMP.Item("PGR1").Total = mCONCEPTOS_TMP.Item("PGR1").Cap1
				mTotalGravado = mCONCEPTOS_TMP.Item("PGR1").Total
			Else
				' Example: 7000 * 2 + 0 = 14000 in the first sequence, and 7000 * 1 + 7000
				' accumulated = 14000 in the second, so each sequence works from the same monthly
				' figure.
				mTotalGravado = (mCONCEPTOS_TMP.Item("PGR1").Total * mMesesTrab) + mANUALES_TMP.Item("PGR1").AcumuladoMensual
			End If


			' The check uses the current PGR1 Total, not the projected base, so a zero current
			' amount zeroes IMP1, CRED and SUBS even when the month has accumulations.
			If mCONCEPTOS_TMP.Item("PGR1").Total > 0 Then

				Dim mImpuestos113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mTotalGravado)
				Dim mImpuestos114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mTotalGravado)
				Dim mImpuestos115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mTotalGravado)

				'***************************************************
				If mCONCEPTOS_TMP.Item("IMP1").Capturado Then
					' A captured IMP1 uses Cap1 only; it is still divided by the remaining
					' sequences below.
					mCONCEPTOS_TMP.Item("IMP1").Total = mCONCEPTOS_TMP.Item("IMP1").Cap1
				Else
					mLimiteInferior = mImpuestos113.LimiteInferior
					mCuotaFija = mImpuestos113.CuotaFija
					mPorcentajeExced = (mImpuestos113.Excedente / 100)

					'***************************************************
					mISPT = (((mTotalGravado - mLimiteInferior) * mPorcentajeExced) + mCuotaFija)
					' Monthly tax minus IMP1 already withheld this month gives what the rest of
					' the month still owes.
					mCONCEPTOS_TMP.Item("IMP1").Total = mISPT - mANUALES_TMP.Item("IMP1").AcumuladoMensual
				End If

				'***************************************************
				If mCONCEPTOS_TMP.Item("CRED").Capturado Then
					mCONCEPTOS_TMP.Item("CRED").Total = mCONCEPTOS_TMP.Item("CRED").Cap1
				Else
					mCredito = mImpuestos115.CuotaFija
					mCONCEPTOS_TMP.Item("CRED").Total = mCredito - mANUALES_TMP.Item("CRED").AcumuladoMensual
				End If

				'***************************************************
				'Proyeccion quincenal del 1er mes
				mCONCEPTOS_TMP.Item("IMP1").Total = mCONCEPTOS_TMP.Item("IMP1").Total / mMesesTrab
				' Together with the IMP1 division, spreads the remaining amounts evenly. Example:
				' 1200 still owed with 2 sequences left gives 600 this run.
				mCONCEPTOS_TMP.Item("CRED").Total = mCONCEPTOS_TMP.Item("CRED").Total / mMesesTrab
			Else
				mCONCEPTOS_TMP.Item("IMP1").Total = 0
				mCONCEPTOS_TMP.Item("CRED").Total = 0
				mCONCEPTOS_TMP.Item("SUBS").Total = 0
			End If


			' SUBS is not part of the netting in this variant; only IMP1 and CRED are.
			mISR = mCONCEPTOS_TMP.Item("IMP1").Total - mCONCEPTOS_TMP.Item("CRED").Total

			If mISR > 0 Then
				'********************************************************
				mCONCEPTOS_TMP.Item("51").Total = mISR
				mCONCEPTOS_TMP.Item("51A").Total = 0
			ElseIf mISR < 0 Then
				'********************************************************
				mCONCEPTOS_TMP.Item("51").Total = 0
				mCONCEPTOS_TMP.Item("51A").Total = mISR
			End If

			' A captured 51 clears 51A after taking its value; a captured 51A is applied next and
			' clears 51, so 51A wins when both are captured.
			If mCONCEPTOS_TMP.Item("51").Capturado Then
				If mCONCEPTOS_TMP.Item("51").Cap1 Then
					mCONCEPTOS_TMP.Item("51").Total = mCONCEPTOS_TMP.Item("51").Cap1
				ElseIf mCONCEPTOS_TMP.Item("51").Cap2 Then
					mCONCEPTOS_TMP.Item("51").Total = mCONCEPTOS_TMP.Item("51").Cap2
				ElseIf mCONCEPTOS_TMP.Item("51").Cap3 Then
					mCONCEPTOS_TMP.Item("51").Total = mCONCEPTOS_TMP.Item("51").Cap3
				End If
				mCONCEPTOS_TMP.Item("51A").Total = 0
			End If

			If mCONCEPTOS_TMP.Item("51A").Capturado Then
				If mCONCEPTOS_TMP.Item("51A").Cap1 Then
					mCONCEPTOS_TMP.Item("51A").Total = mCONCEPTOS_TMP.Item("51A").Cap1
				ElseIf mCONCEPTOS_TMP.Item("51A").Cap2 Then
					mCONCEPTOS_TMP.Item("51A").Total = mCONCEPTOS_TMP.Item("51A").Cap2
				ElseIf mCONCEPTOS_TMP.Item("51A").Cap3 Then
					mCONCEPTOS_TMP.Item("51A").Total = mCONCEPTOS_TMP.Item("51A").Cap3
				End If
				mCONCEPTOS_TMP.Item("51").Total = 0
			End If

		Catch ex As Exception
			MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Fortnightly-style variant: the month's taxable amount is the current PGR1, plus the month's
	''' accumulation, plus SueldoDiario times the days still to come in the month, counted in blocks
	''' of 14. The tax and credit still owed for the month are either taken whole at month end or
	''' prorated by this run's days, and only periods whose Categoria is CATORCENAL get a computed
	''' IMP1 or a computed positive CRED.
	''' </summary>
	Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
		Dim mCONCEPTOS_TMP As CLS_COLLECTION_CONCEPTOS
		Dim mPERIODO_TMP As CLS_PERIODO
		Dim mANUALES_TMP As CLS_COLLECTION_CONCEPTOS
		Dim mMesesProyeccion As Integer
		Dim mLimiteInferior As Double
		Dim mCuotaFija As Double
		Dim mPorcentajeExced As Double

		Dim mLimiteInferior1 As Double
		Dim mCuotaFija1 As Double
		Dim mPorcentajeExced1 As Double

		Dim mTotalGravado As Double
		Dim mGravadoProyectado As Double

		Dim mISPT As Double
		Dim mSubsidio As Double
		Dim mMesesTrab As Double

		Dim mCredito As Double
		Dim mISR As Double

		Try
			mCONCEPTOS_TMP = mCONCEPTOS
			mPERIODO_TMP = mPERIODO
			mANUALES_TMP = mANUALES

			' Sequences left including this one, with a floor of 1, as in d_51_ISPT_Proyecta.
			mMesesTrab = mPERIODO_TMP.SecuenciasMes - mPERIODO_TMP.SecuenciaActual + 1
			If mMesesTrab <= 0 Then
				mMesesTrab = 1
			End If

			Dim IngresosAcumulados As Double
			Dim DiasAcumulados As Double
			Dim mNumMes As Integer
			Dim mDiasPeriodoMes As Integer
			Dim INGRESOPROYECTADO As Double


			' Each sequence counts as 14 days in every day count below.
			Const mTotalDia = 14


			' Days still to come after this run: 0 at month end, else the remaining sequences
			' times 14 minus this run's 14. Example: 2 sequences left give 28 - 14 = 14.
			IngresosAcumulados = IIf(mPERIODO_TMP.IsMesFin, 0, (mMesesTrab * mTotalDia))

			If IngresosAcumulados > 0 Then
				IngresosAcumulados = IngresosAcumulados - (mTotalDia)
			End If


			' Projected days including this run, such as 28 for 2 sequences left; used as the
			' divisor mid-month. At month end it is 0, but that branch does not divide by it.
			INGRESOPROYECTADO = IIf(mPERIODO_TMP.IsMesFin, 0, (mMesesTrab * mTotalDia))

			' Days in the whole month's sequences; example: 2 sequences give 28, the divisor for
			' scaling a negative 51A at month end.
			mDiasPeriodoMes = mPERIODO_TMP.SecuenciasMes * mTotalDia

			' This run's worked days: DVIG, SEPD and DVAC.
			DiasAcumulados = mCONCEPTOS_TMP.Item("DVIG").Total + mCONCEPTOS_TMP.Item("SEPD").Total + mCONCEPTOS_TMP.Item("DVAC").Total

			' Month-to-date days including this run, rounded to an Integer by CInt; a sum of 0
			' with no days in this run zeroes IMP1 and CRED below.
			mNumMes = CInt(DiasAcumulados + mANUALES_TMP.Item("DVIG").AcumuladoMensual + mANUALES_TMP.Item("SEPD").AcumuladoMensual + mANUALES_TMP.Item("DVAC").AcumuladoMensual)


			' A captured PGR1 uses only Cap1 as the monthly base, with no accumulation or salary
			' projection.
			If mCONCEPTOS_TMP.Item("PGR1").Capturado Then
				mCONCEPTOS_TMP.Item("PGR1").Total = mCONCEPTOS_TMP.Item("PGR1").Cap1
				mTotalGravado = mCONCEPTOS_TMP.Item("PGR1").Total

			Else
				' Example: PGR1 7000, nothing accumulated, SueldoDiario 500 and 14 days to come
				' give 7000 + 500 * 14 = 14000.
				mTotalGravado = (mCONCEPTOS_TMP.Item("PGR1").Total + mANUALES_TMP.Item("PGR1").AcumuladoMensual) + (mTRABAJADOR.SueldoDiario * IngresosAcumulados)
			End If

			' The gate is the current PGR1 Total; when it is not positive, only IMP1 and CRED are
			' zeroed and SUBS keeps its value.
			If mCONCEPTOS_TMP.Item("PGR1").Total > 0 Then

				Dim mImpuestos113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mTotalGravado)
				Dim mImpuestos114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mTotalGravado)
				Dim mImpuestos115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mTotalGravado)

				'***************************************************
				If mCONCEPTOS_TMP.Item("IMP1").Capturado Then
					mCONCEPTOS_TMP.Item("IMP1").Total = mCONCEPTOS_TMP.Item("IMP1").Cap1
				Else
					mLimiteInferior = mImpuestos113.LimiteInferior
					mCuotaFija = mImpuestos113.CuotaFija
					mPorcentajeExced = (mImpuestos113.Excedente / 100)
					'***************************************************
					mISPT = (((mTotalGravado - mLimiteInferior) * mPorcentajeExced) + mCuotaFija)

					' For other categories the computed IMP1 is never written, so it keeps its
					' earlier Total.
					If mPERIODO_TMP.Categoria = "CATORCENAL" Then
						If mPERIODO_TMP.IsMesFin = True Then
							If (mNumMes + DiasAcumulados) = 0 Then
								mCONCEPTOS_TMP.Item("IMP1").Total = 0
							Else
								mCONCEPTOS_TMP.Item("IMP1").Total = mISPT - mANUALES_TMP.Item("IMP1").AcumuladoMensual
							End If
						Else
							'*** Mes anterior
							If (mNumMes + DiasAcumulados) = 0 Then
								mCONCEPTOS_TMP.Item("IMP1").Total = 0
							Else
								' Mid-month the tax still owed is prorated by this run's days over
								' the projected days. Example: tax 1500, nothing withheld, 14 of
								' 28 days gives 750.
								mCONCEPTOS_TMP.Item("IMP1").Total = ((mISPT - mANUALES_TMP.Item("IMP1").AcumuladoMensual) / INGRESOPROYECTADO) * DiasAcumulados
							End If
						End If
					End If

					If mPERIODO_TMP.Categoria = "CATORCENAL" Then
						If mPERIODO_TMP.IsMesFin = True Then
							If (mNumMes + DiasAcumulados) = 0 Then
								mCONCEPTOS_TMP.Item("IMP1").Total = 0
							Else
								mCONCEPTOS_TMP.Item("IMP1").Total = mISPT - mANUALES_TMP.Item("IMP1").AcumuladoMensual
							End If
						Else
							'*** Mes anterior
							If (mNumMes + DiasAcumulados) = 0 Then
								mCONCEPTOS_TMP.Item("IMP1").Total = 0
							Else
								mCONCEPTOS_TMP.Item("IMP1").Total = ((mISPT - mANUALES_TMP.Item("IMP1").AcumuladoMensual) / INGRESOPROYECTADO) * DiasAcumulados
							End If
						End If
					End If
				End If

				If mCONCEPTOS_TMP.Item("CRED").Capturado Then
					mCONCEPTOS_TMP.Item("CRED").Total = mCONCEPTOS_TMP.Item("CRED").Cap1
				Else
					' A non-positive 115 fixed amount skips the CATORCENAL proration and goes to
					' the Else branch.
					mCredito = mImpuestos115.CuotaFija
					' The credit follows the same month-end and mid-month rules as IMP1, netting
					' CRED already granted this month.
					If mCredito > 0 Then
						If mPERIODO_TMP.Categoria = "CATORCENAL" Then
							If mPERIODO_TMP.IsMesFin = True Then
								If (mNumMes + DiasAcumulados) = 0 Then
									mCONCEPTOS_TMP.Item("CRED").Total = 0
								Else
									mCONCEPTOS_TMP.Item("CRED").Total = (mCredito - mANUALES_TMP.Item("CRED").AcumuladoMensual)

								End If
							Else
								'*** Mes anterior
								If (mNumMes + DiasAcumulados) = 0 Then
									mCONCEPTOS_TMP.Item("CRED").Total = 0
								Else
									mCONCEPTOS_TMP.Item("CRED").Total = ((mCredito - mANUALES_TMP.Item("CRED").AcumuladoMensual) / INGRESOPROYECTADO) * DiasAcumulados

								End If
							End If
						End If

						If mPERIODO_TMP.Categoria = "CATORCENAL" Then
							If mPERIODO_TMP.IsMesFin = True Then
								If (mNumMes + DiasAcumulados) = 0 Then
									mCONCEPTOS_TMP.Item("CRED").Total = 0
								Else
									mCONCEPTOS_TMP.Item("CRED").Total = mCredito - mANUALES_TMP.Item("CRED").AcumuladoMensual
								End If
							Else
								'*** Mes anterior
								If (mNumMes + DiasAcumulados) = 0 Then
									mCONCEPTOS_TMP.Item("CRED").Total = 0
								Else
									mCONCEPTOS_TMP.Item("CRED").Total = (mCredito - mANUALES_TMP.Item("CRED").AcumuladoMensual) / INGRESOPROYECTADO * DiasAcumulados
								End If
							End If
						End If
					Else

						' With no credit due, any credit granted earlier this month is reversed as
						' a negative CRED. Example: 200 accumulated gives -200, raising the net
						' ISR by 200.
						mCONCEPTOS_TMP.Item("CRED").Total = 0
						If mANUALES_TMP.Item("CRED").AcumuladoMensual > 0 Then
							mCONCEPTOS_TMP.Item("CRED").Total = (mANUALES_TMP.Item("CRED").AcumuladoMensual * -1)
						End If


					End If
				End If


			Else
				' SUBS is not reset here, unlike in the other projection variants.
				mCONCEPTOS_TMP.Item("IMP1").Total = 0
				mCONCEPTOS_TMP.Item("CRED").Total = 0
			End If


			' As elsewhere, a net of exactly 0 leaves 51 and 51A with their earlier values.
			mISR = mCONCEPTOS_TMP.Item("IMP1").Total - mCONCEPTOS_TMP.Item("CRED").Total

			If mISR > 0 Then
				'********************************************************
				mCONCEPTOS_TMP.Item("51").Total = mISR
				mCONCEPTOS_TMP.Item("51A").Total = 0
			ElseIf mISR < 0 Then
				'********************************************************
				mCONCEPTOS_TMP.Item("51").Total = 0
				mCONCEPTOS_TMP.Item("51A").Total = mISR
			End If
			' Mid-month a negative net, or a 51A left over from earlier, is not refunded: both
			' results are cleared and CRED is set equal to IMP1 so that IMP1 minus CRED shows 0.
			If mPERIODO_TMP.IsMesFin = False And mCONCEPTOS_TMP.Item("51A").Total <> 0 Then
				mCONCEPTOS_TMP.Item("51").Total = 0
				mCONCEPTOS_TMP.Item("51A").Total = 0
				mCONCEPTOS_TMP.Item("CRED").Total = mCONCEPTOS_TMP.Item("IMP1").Total
			End If
			' At month end a negative 51A is scaled by month-to-date days over the month's 14-day
			' blocks. Example: -100 with 21 of 28 days gives -75.
			If mPERIODO_TMP.IsMesFin = True And mCONCEPTOS_TMP.Item("51A").Total < 0 Then
				mCONCEPTOS_TMP.Item("51A").Total = mCONCEPTOS_TMP.Item("51A").Total / mDiasPeriodoMes * (mANUALES_TMP.Item("DVIG").AcumuladoMensual + mANUALES_TMP.Item("SEPD").AcumuladoMensual + DiasAcumulados)
			End If

			' A captured 51 clears 51A; the 51A capture runs after it and clears 51, so 51A wins
			' when both are captured.
			If mCONCEPTOS_TMP.Item("51").Capturado Then
				If mCONCEPTOS_TMP.Item("51").Cap1 Then
					mCONCEPTOS_TMP.Item("51").Total = mCONCEPTOS_TMP.Item("51").Cap1
				ElseIf mCONCEPTOS_TMP.Item("51").Cap2 Then
					mCONCEPTOS_TMP.Item("51").Total = mCONCEPTOS_TMP.Item("51").Cap2
				ElseIf mCONCEPTOS_TMP.Item("51").Cap3 Then
					mCONCEPTOS_TMP.Item("51").Total = mCONCEPTOS_TMP.Item("51").Cap3
				End If
				mCONCEPTOS_TMP.Item("51A").Total = 0
			End If

			If mCONCEPTOS_TMP.Item("51A").Capturado Then
				If mCONCEPTOS_TMP.Item("51A").Cap1 Then
					mCONCEPTOS_TMP.Item("51A").Total = mCONCEPTOS_TMP.Item("51A").Cap1
				ElseIf mCONCEPTOS_TMP.Item("51A").Cap2 Then
					mCONCEPTOS_TMP.Item("51A").Total = mCONCEPTOS_TMP.Item("51A").Cap2
				ElseIf mCONCEPTOS_TMP.Item("51A").Cap3 Then
					mCONCEPTOS_TMP.Item("51A").Total = mCONCEPTOS_TMP.Item("51A").Cap3
				End If
				mCONCEPTOS_TMP.Item("51").Total = 0
			End If

		Catch ex As Exception
			MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Computes withholding for one payroll by projecting PGR1 to a month with a fixed day count,
	''' applying the 113 row for tax, the 113 and 114 rates times the FactorSubcidio parameter for
	''' subsidy, and the 115 row for credit, then prorating each back to the payroll days. There is
	''' no month accumulation and no check for a positive PGR1, so the table lookups always run.
	''' </summary>
	Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim mCONCEPTOS_TMP As CLS_COLLECTION_CONCEPTOS

		Dim mDiasProyeccion As Double

		Dim mLimiteInferior As Double
		Dim mCuotaFija As Double
		Dim mPorcentajeExced As Double

		Dim mLimiteInferior1 As Double
		Dim mCuotaFija1 As Double
		Dim mPorcentajeExced1 As Double
		Dim mLimiteInferior2 As Double
		Dim mCuotaFija2 As Double
		Dim mPorcentajeExced2 As Double

		Dim mTotalGravado As Double
		Dim mGravadoProyectado As Double

		Dim mISPT As Double
		Dim mSubsidio As Double
		Dim mSubsidio1 As Double
		Dim mSubsidio2 As Double

		Dim mCredito As Double
		Dim mISR As Double

		Dim mDiasNomina As Double
		Dim mDiasPago As Double

		Dim mIngresoTotalPTU As Double

		Try
			mCONCEPTOS_TMP = mCONCEPTOS


			mDiasProyeccion = gPARAMS02.DiasProyecta

			' This fixed value replaces the parameter read just before and is the day count used
			' in every projection and proration below.
			mDiasProyeccion = 30.4166


			' Payroll days are DNOM plus DPEND; every amount below is prorated by them.
			mDiasNomina = mCONCEPTOS_TMP.Item("DNOM").Total + mCONCEPTOS_TMP.Item("DPEND").Total
			' Example: PGR1 7500 over 15 days gives 7500 / 15 * 30.4166 = 15208.30.
			mGravadoProyectado = (mCONCEPTOS_TMP.Item("PGR1").Total / mDiasNomina * mDiasProyeccion)

			' Unlike d_51_ISPT_, a captured PGR1 is still projected by days, so a capture is
			' treated as this payroll's amount.
			If mCONCEPTOS_TMP.Item("PGR1").Cap1 Then
				mCONCEPTOS_TMP.Item("PGR1").Total = mCONCEPTOS_TMP.Item("PGR1").Cap1

				mGravadoProyectado = (mCONCEPTOS_TMP.Item("PGR1").Total / mDiasNomina * mDiasProyeccion)
			ElseIf mCONCEPTOS_TMP.Item("PGR1").Cap2 Then
				mCONCEPTOS_TMP.Item("PGR1").Total = mCONCEPTOS_TMP.Item("PGR1").Cap2

				mGravadoProyectado = (mCONCEPTOS_TMP.Item("PGR1").Total / mDiasNomina * mDiasProyeccion)
			ElseIf mCONCEPTOS_TMP.Item("PGR1").Cap3 Then
				mCONCEPTOS_TMP.Item("PGR1").Total = mCONCEPTOS_TMP.Item("PGR1").Cap3

				mGravadoProyectado = (mCONCEPTOS_TMP.Item("PGR1").Total / mDiasNomina * mDiasProyeccion)
			End If
			' A zero day count forces a zero base, and every prorated amount below also becomes 0
			' because it is multiplied by mDiasNomina.
			If mDiasNomina = 0 Then
				mGravadoProyectado = 0
			End If


			Dim mImpuestos113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mGravadoProyectado)
			Dim mImpuestos114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mGravadoProyectado)
			Dim mImpuestos115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mGravadoProyectado)

			mLimiteInferior = mImpuestos113.LimiteInferior
			mCuotaFija = mImpuestos113.CuotaFija
			mPorcentajeExced = (mImpuestos113.Excedente / 100)

			mISPT = (((mGravadoProyectado - mLimiteInferior) * mPorcentajeExced) + mCuotaFija)

			' The monthly tax is prorated to payroll days. Example: 2000 / 30.4166 * 15 = 986.30.
			mCONCEPTOS_TMP.Item("IMP1").Total = mISPT / mDiasProyeccion * mDiasNomina

			If mCONCEPTOS_TMP.Item("IMP1").Capturado Then
				If mCONCEPTOS_TMP.Item("IMP1").Cap1 Then
					mCONCEPTOS_TMP.Item("IMP1").Total = mCONCEPTOS_TMP.Item("IMP1").Cap1
				ElseIf mCONCEPTOS_TMP.Item("IMP1").Cap2 Then
					mCONCEPTOS_TMP.Item("IMP1").Total = mCONCEPTOS_TMP.Item("IMP1").Cap2
				ElseIf mCONCEPTOS_TMP.Item("IMP1").Cap3 Then
					mCONCEPTOS_TMP.Item("IMP1").Total = mCONCEPTOS_TMP.Item("IMP1").Cap3
				End If
			End If

			mLimiteInferior1 = mImpuestos114.LimiteInferior
			mCuotaFija1 = mImpuestos114.CuotaFija
			mPorcentajeExced1 = (mImpuestos114.Excedente / 100)

			' Subsidy is the 114 row applied with both the 113 and 114 rates, scaled by the
			' FactorSubcidio parameter. Example: a gross of 400 with factor 0.6 gives 240.
			mSubsidio = (((mGravadoProyectado - mLimiteInferior1) * mPorcentajeExced * mPorcentajeExced1 + mCuotaFija1) * gPARAMS02.FactorSubcidio)
			mCONCEPTOS_TMP.Item("SUBS").Total = mSubsidio / mDiasProyeccion * mDiasNomina

			' SUBN gets the part of the gross subsidy the factor leaves out, prorated the same
			' way; in the example, 400 - 240 = 160 before proration.
			mCONCEPTOS_TMP.Item("SUBN").Total = ((((mGravadoProyectado - mLimiteInferior1) * mPorcentajeExced * mPorcentajeExced1 + mCuotaFija1) - mSubsidio) / mDiasProyeccion * mDiasNomina)

			mCredito = mImpuestos115.CuotaFija
			' The 115 fixed amount is prorated by payroll days; captured values replace it without
			' a Capturado check.
			mCONCEPTOS_TMP.Item("CRED").Total = mCredito / mDiasProyeccion * mDiasNomina

			If mCONCEPTOS_TMP.Item("CRED").Cap1 Then
				mCONCEPTOS_TMP.Item("CRED").Total = mCONCEPTOS_TMP.Item("CRED").Cap1
			ElseIf mCONCEPTOS_TMP.Item("CRED").Cap2 Then
				mCONCEPTOS_TMP.Item("CRED").Total = mCONCEPTOS_TMP.Item("CRED").Cap2
			ElseIf mCONCEPTOS_TMP.Item("CRED").Cap3 Then
				mCONCEPTOS_TMP.Item("CRED").Total = mCONCEPTOS_TMP.Item("CRED").Cap3
			End If

			' Both SUBS and CRED are subtracted from the tax in this variant.
			mISR = mCONCEPTOS_TMP.Item("IMP1").Total - (mCONCEPTOS_TMP.Item("SUBS").Total + mCONCEPTOS_TMP.Item("CRED").Total)

			' Else instead of ElseIf: a net of exactly 0 writes 0 into both 51 and 51A.
			If mISR > 0 Then
				'********************************************************
				mCONCEPTOS_TMP.Item("51").Total = mISR
				mCONCEPTOS_TMP.Item("51A").Total = 0
			Else
				'********************************************************
				mCONCEPTOS_TMP.Item("51").Total = 0
				mCONCEPTOS_TMP.Item("51A").Total = mISR
			End If

			' A captured 51 replaces its value but does not clear 51A here.
			If mCONCEPTOS_TMP.Item("51").Capturado Then

				If mCONCEPTOS_TMP.Item("51").Cap1 Then
					mCONCEPTOS_TMP.Item("51").Total = mCONCEPTOS_TMP.Item("51").Cap1
				ElseIf mCONCEPTOS_TMP.Item("51").Cap2 Then
					mCONCEPTOS_TMP.Item("51").Total = mCONCEPTOS_TMP.Item("51").Cap2
				ElseIf mCONCEPTOS_TMP.Item("51").Cap3 Then
					mCONCEPTOS_TMP.Item("51").Total = mCONCEPTOS_TMP.Item("51").Cap3
				End If

			End If

			' These overrides run without checking Capturado, and a true 51A capture does not
			' clear 51.
			If mCONCEPTOS_TMP.Item("51A").Cap1 Then
				mCONCEPTOS_TMP.Item("51A").Total = mCONCEPTOS_TMP.Item("51A").Cap1
			ElseIf mCONCEPTOS_TMP.Item("51A").Cap2 Then
				mCONCEPTOS_TMP.Item("51A").Total = mCONCEPTOS_TMP.Item("51A").Cap2
			ElseIf mCONCEPTOS_TMP.Item("51A").Cap3 Then
				mCONCEPTOS_TMP.Item("51A").Total = mCONCEPTOS_TMP.Item("51A").Cap3
			End If

		Catch ex As Exception
			' The worker's Clave is included so the failing record can be identified.
			MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
		End Try
	End Function

End Class
