' Computes payroll deduction and contribution concepts: tax withholdings and adjustments (51x),
' social security contributions (52, 52A, 52D) and vouchers (53). Every method works on the shared
' concept collection keyed by concept code and returns no value; results are written into Total,
' Saldo, Exento and Gravado of those concepts. Most methods first honour a manually captured
' amount (Capturado, Cap1 to Cap3) and otherwise derive Total from other concepts, balances,
' global parameters or the IMSS rate table. Some methods depend on call order: d_51F reads the 51J
' Total, d_52 reads day-count concepts, and d_51D_AjusteAnualIspt clears the 51D capture flags
' that d_51D_ISR_AJUSTE_ANUAL_ tests. Each method catches its own exceptions and shows them in a
' message box, so the caller continues with whatever values were assigned before the failure.
Imports MinetraCore.SQL
Imports MinetraLogic.CLS_LOGIC
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.MOD_TABLAS_NOMINA
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms

Partial Public Class CLS_TORMEVIO
	Implements I_FORMULARIO

#Region "Privilegios"

	''' <summary>
	''' Sets 51C from the capture if one exists. Otherwise it applies an effective tax rate, derived
	''' from the worker's monthly wage, to the PGR3 Total. A negative result is moved to concept 800
	''' as a positive amount.
	''' </summary>
	Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
		'Guarda Cap.........................................................................................
		Dim Cimpuestos As New CLS_IMPUESTOS
		Try
			With mCONCEPTOS("51C")
				If .Capturado Then
					' Takes the first nonzero capture field in the order Cap1, Cap2, Cap3; if all
					' three are zero, Total becomes 0.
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

					' Uses the number of days in the month of the period start, not the days
					' actually worked; February in a leap year gives 29.
					Dim Diastrabajados As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
					Dim SueldoDiarioIntegrado = mTRABAJADOR.SueldoDiario * Diastrabajados
					Cimpuestos.CalculoReglamento113SinSubsEmp_(SueldoDiarioIntegrado)
					' The rate is ISPT over the monthly base. For example, a daily wage of 300
					' over a 30-day month gives 9000; an ISPT of 900 gives a rate of 0.1, and a
					' PGR3 Total of 2000 then gives a 51C Total of 200.
					Dim TasaCalculadaMaxima = Cimpuestos.ISPT / SueldoDiarioIntegrado
					Dim Ajuste = mCONCEPTOS("PGR3").Total * TasaCalculadaMaxima

					' With a PGR3 Total of -500 and a rate of 0.1, the adjustment is -50, so
					' concept 800 gets 50 and 51C gets 0.
					If Ajuste < 0 Then
						mCONCEPTOS("800").Total = Ajuste * -1
						.Total = 0
					Else
						.Total = Ajuste
					End If
				End If
			End With
		Catch ex As System.Exception
			MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Acts only when 51D is captured. It routes the sign of Cap1 to two other concepts and then
	''' clears the 51D capture. When Cap1 is 0, nothing is routed, but the capture is still cleared.
	''' </summary>
	Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		'Guarda Cap.........................................................................................
		Try
			With mCONCEPTOS("51D")
				If .Capturado Then
					If .Cap1 <> 0 Then
						If .Cap1 < 0 Then
							' A negative Cap1 goes to 890Z as a positive amount; for example,
							' -1200 becomes 1200. A positive Cap1 goes to 590Z unchanged.
							mCONCEPTOS("890Z").Total = .Cap1 * -1
						ElseIf .Cap1 > 0 Then
							mCONCEPTOS("590Z").Total = .Cap1
						End If
					End If

					' Resets every capture field and clears Capturado, so 51D adds nothing itself.
					' If d_51D_ISR_AJUSTE_ANUAL_ runs after this, it finds Capturado False and
					' leaves the 51D Total at 0.
					mCONCEPTOS("51D").Cap1 = 0
					mCONCEPTOS("51D").Cap2 = 0
					mCONCEPTOS("51D").Cap3 = 0
					mCONCEPTOS("51D").Total = 0
					mCONCEPTOS("51D").Exento = 0
					mCONCEPTOS("51D").Capturado = False
				End If
			End With

		Catch ex As System.Exception
			MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Ignores Capturado and takes the first nonzero of Cap1, Cap2, Cap3. When all three are zero,
	''' the existing Total is left unchanged rather than set to 0.
	''' </summary>
	Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		'Guarda Cap.........................................................................................
		Try

			With mCONCEPTOS
				If .Item("51B").Cap1 <> 0 Then
					.Item("51B").Total = .Item("51B").Cap1
				ElseIf .Item("51B").Cap2 <> 0 Then
					.Item("51B").Total = .Item("51B").Cap2
				ElseIf .Item("51B").Cap3 <> 0 Then
					.Item("51B").Total = .Item("51B").Cap3
				End If
			End With


		Catch ex As System.Exception
			MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' A captured 51C uses only Cap1, falling back to 0. Without a capture, each 51C balance adds
	''' one instalment to Total, and Saldo keeps what remains of that balance.
	''' </summary>
	Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
		'Guarda Cap.........................................................................................
		Dim mSALDO As CLS_SALDOS
		Dim Remanente As Double
		Try
			If mCONCEPTOS("51C").Capturado Then
				If mCONCEPTOS("51C").Cap1 <> 0 Then
					mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
				Else
					mCONCEPTOS("51C").Total = 0
				End If
			Else
				' When there are no balances, Total is left as it was.
				If Not mSALDOS Is Nothing Then
					For Each mSALDO In mSALDOS
						If mSALDO.ClaveConcepto = "51C" Then
							' With a Saldo of 1000 and a Descuento of 300, Total gains 300 and
							' Saldo becomes 700. With a Saldo of 200, the remainder is -100, so
							' Total gains only 200 and Saldo becomes 0. An equal Saldo and
							' Descuento also take the Saldo branch and leave 0.
							Remanente = mSALDO.Saldo - mSALDO.Descuento
							With mCONCEPTOS("51C")
								' Total accumulates with +=, so it adds to any amount already in
								' 51C. If several 51C balances exist, Saldo ends up holding only
								' the last one's remainder.
								.Total += IIf(Remanente > 0, mSALDO.Descuento, mSALDO.Saldo)
							End With
							mCONCEPTOS("51C").Saldo = IIf(Remanente > 0, Remanente, 0)
						End If
					Next
				End If

			End If
		Catch ex As System.Exception
			MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Same first-nonzero rule as d_51B_AJUSTE_ISPT_, applied to 51E; when no capture field is
	''' nonzero, Total is untouched.
	''' </summary>
	Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			With mCONCEPTOS
				If .Item("51E").Cap1 <> 0 Then
					.Item("51E").Total = .Item("51E").Cap1
				ElseIf .Item("51E").Cap2 <> 0 Then
					.Item("51E").Total = .Item("51E").Cap2
				ElseIf .Item("51E").Cap3 <> 0 Then
					.Item("51E").Total = .Item("51E").Cap3
				End If
			End With
		Catch ex As System.Exception
			MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
		End Try
	End Function


	''' <summary>
	''' When 51B is captured, only Cap1 is used; Cap2 and Cap3 are ignored. Without a capture, Total
	''' keeps its earlier value. Exento and Gravado are zeroed in both cases, and the same pattern
	''' repeats for the other capture-only concepts below.
	''' </summary>
	Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODo As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		'Guarda Cap.........................................................................................
		Try
			With mCONCEPTOS
				If .Item("51B").Capturado Then
					.Item("51B").Total = .Item("51B").Cap1
				End If
				.Item("51B").Exento = 0
				.Item("51B").Gravado = 0
			End With


		Catch ex As System.Exception
			MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Same capture-only rule for 51C; this writes the same 51C Total that d_51xx_REGLAMENTO_79_
	''' and d_51C_AJUSTE_CREDITO_ also set, so the one run last wins.
	''' </summary>
	Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODo As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		'Guarda Cap.........................................................................................
		Try

			With mCONCEPTOS
				If .Item("51C").Capturado Then
					.Item("51C").Total = .Item("51C").Cap1
				End If
				.Item("51C").Exento = 0
				.Item("51C").Gravado = 0
			End With


		Catch ex As System.Exception
			MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Same capture-only rule for 51D; it has no effect on Total once d_51D_AjusteAnualIspt has
	''' cleared Capturado.
	''' </summary>
	Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODo As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		'Guarda Cap.........................................................................................
		Try
			With mCONCEPTOS

				If .Item("51D").Capturado Then
					.Item("51D").Total = .Item("51D").Cap1
				End If
				.Item("51D").Exento = 0
				.Item("51D").Gravado = 0
			End With

		Catch ex As System.Exception
			MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Same capture-only rule for 51E; it also competes with d_51E_ComplementoSubsidioEmpleo for
	''' the 51E Total.
	''' </summary>
	Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODo As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		'Guarda Cap.........................................................................................
		Try

			With mCONCEPTOS
				If .Item("51E").Capturado Then
					.Item("51E").Total = .Item("51E").Cap1
				End If
				.Item("51E").Exento = 0
				.Item("51E").Gravado = 0
			End With


		Catch ex As System.Exception
			MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Always recomputes 51G as 10% of the 01A Total and ignores any capture; for example, an 01A
	''' Total of 5000 gives 500.
	''' </summary>
	Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODo As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		'Guarda Cap.........................................................................................
		Try
			With mCONCEPTOS
				Dim A01A = .Item("01A").Total
				Dim Isr As Double = A01A * 0.1
				.Item("51G").Total = Isr
			End With


		Catch ex As System.Exception
			MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Same capture-only rule for 51H.
	''' </summary>
	Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODo As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		'Guarda Cap.........................................................................................
		Try
			With mCONCEPTOS
				If .Item("51H").Capturado Then
					.Item("51H").Total = .Item("51H").Cap1
				End If
				.Item("51H").Exento = 0
				.Item("51H").Gravado = 0
			End With
		Catch ex As System.Exception
			MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Same capture-only rule for 51I.
	''' </summary>
	Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODo As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		'Guarda Cap.........................................................................................
		Try
			With mCONCEPTOS
				If .Item("51I").Capturado Then
					.Item("51I").Total = .Item("51I").Cap1
				End If
				.Item("51I").Exento = 0
				.Item("51I").Gravado = 0
			End With
		Catch ex As System.Exception
			MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Without a capture, 51J is 16% of the 01A Total stored as a negative amount; for example,
	''' 5000 gives -800. Because d_51F_IVA_RETENIDO_ derives its value from this Total, this method
	''' must run first.
	''' </summary>
	Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODo As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			With mCONCEPTOS
				If .Item("51J").Capturado Then
					.Item("51J").Total = .Item("51J").Cap1
				Else
					.Item("51J").Total = .Item("01A").Total * 0.16 * -1
				End If
				.Item("51J").Exento = 0
				.Item("51J").Gravado = 0
			End With
		Catch ex As System.Exception
			MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Without a capture, 51F is two thirds of 51J with the sign flipped. For example, a 51J Total
	''' of -800 gives 533.33. If 51J has not been computed yet, its stale Total is used instead.
	''' </summary>
	Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODo As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try

			With mCONCEPTOS
				If .Item("51F").Capturado Then
					.Item("51F").Total = .Item("51F").Cap1
				Else
					.Item("51F").Total = .Item("51J").Total / 3 * 2 * -1
				End If
				.Item("51F").Exento = 0
				.Item("51F").Gravado = 0
			End With


		Catch ex As System.Exception
			MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
		End Try
	End Function
#End Region

#Region "Aportaciones"

	''' <summary>
	''' Computes the worker's IMSS contribution into 52, and its capped portion into 52A, from the
	''' integrated wage, the rate row in force on the period start and the days with entitlement net
	''' of absences.
	''' </summary>
	Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal operacion As String)
		Dim mCONC As CLS_CONCEPTO
		Dim xTRABAJADOR As CLS_TRABAJADORc
		Dim xCONCEPTOS, xANUALES As CLS_COLLECTION_CONCEPTOS
		Dim ROWS() As System.Data.DataRow
		Dim ROW As System.Data.DataRow
		Dim CPT As Double
		Dim PDT As Double
		Dim CPTrabajador As Double
		Dim IVT As Double
		Dim CVT As Double
		Dim CVST As Integer
		Dim IVST As Integer
		Dim SalarioMinimoDF As Double
		Dim umaValor As Double
		Dim DiasDerechoIMSS As Integer
		Dim diashabil As Integer
		Try

			xCONCEPTOS = mCONCEPTOS
			xTRABAJADOR = mTRABAJADOR
			xANUALES = mANUALES
			' A value of "SI" in AplicaUma selects the UMA daily value; anything else selects the
			' minimum wage. This base is used for the 3-times threshold and for the IVST and CVST
			' caps.
			SalarioMinimoDF = IIf(xCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
			umaValor = IIf(xCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
			Dim mesCalendario As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
			'***** Incapacidades y Ausencias Que No Generan Descuento de IMSS
			Dim INCAPACIDADES As Integer = xANUALES.Item("DAUS").AcumuladoMensual
			' Monthly accumulated absences minus the disability and DIASM and DIAST day types.
			INCAPACIDADES -= (xANUALES.Item("DINCAP").AcumuladoMensual + xANUALES.Item("DIASM").AcumuladoMensual + xANUALES.Item("DIAST").AcumuladoMensual)
			If diashabil >= 7 Then
				INCAPACIDADES -= 7
			Else
				INCAPACIDADES = 0
			End If
			' Current-period absences excluding DINCAP, DIASM and DIAST; for example, DAUS 5 and
			' DINCAP 2 give 3. Assigning the Double totals to an Integer rounds them.
			Dim FALTAS_INC_NO_GRAVADAS As Integer = xCONCEPTOS.Item("DAUS").Total
			FALTAS_INC_NO_GRAVADAS -= (xCONCEPTOS.Item("DINCAP").Total + xCONCEPTOS.Item("DIASM").Total + xCONCEPTOS.Item("DIAST").Total)
			Dim TOTAL_AUSENCIAS_ANTERIOS As Integer = INCAPACIDADES + FALTAS_INC_NO_GRAVADAS
			TOTAL_AUSENCIAS_ANTERIOS = IIf((TOTAL_AUSENCIAS_ANTERIOS < 0), 0, TOTAL_AUSENCIAS_ANTERIOS)
			'ELIMINA LAS FALTAS INCLUYENDO DM DS DST
			DiasDerechoIMSS = xCONCEPTOS.Item("DVIG").Total + xCONCEPTOS.Item("DPEND").Total
			Dim ProrrateoConfianza As Integer = 0
			' Adds one entitlement day only when every listed condition holds: a 31-day month, a
			' category starting with Q or M, a month-end period, worker category factor "C",
			' PagoConfianza enabled and operation "N". For example, DVIG 15 then becomes 16.
			If mesCalendario = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And xTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And operacion = "N" Then
				ProrrateoConfianza = 1
			End If
			mCONC = mCONCEPTOS("52")
			DiasDerechoIMSS += ProrrateoConfianza
			' The first three day counts are identical: entitlement days minus DINCAP, DIASM and
			' DIAST. The last two also subtract the other absences. For example, 16 days with
			' DINCAP 2 and 3 other absences give 14 and 11; all five are clamped at 0 below.
			Dim DF_VIG As Integer = DiasDerechoIMSS - (xCONCEPTOS.Item("DINCAP").Total + xCONCEPTOS.Item("DIASM").Total + xCONCEPTOS.Item("DIAST").Total)
			Dim DF_INCA_IMSS As Integer = DiasDerechoIMSS - (xCONCEPTOS.Item("DINCAP").Total + xCONCEPTOS.Item("DIASM").Total + xCONCEPTOS.Item("DIAST").Total)
			Dim DF_PEND As Integer = DiasDerechoIMSS - (xCONCEPTOS.Item("DINCAP").Total + xCONCEPTOS.Item("DIASM").Total + xCONCEPTOS.Item("DIAST").Total)
			Dim DF_IVT As Integer = DiasDerechoIMSS - FALTAS_INC_NO_GRAVADAS - (xCONCEPTOS.Item("DINCAP").Total + xCONCEPTOS.Item("DIASM").Total + xCONCEPTOS.Item("DIAST").Total)
			Dim DF_CVT As Integer = DiasDerechoIMSS - FALTAS_INC_NO_GRAVADAS - (xCONCEPTOS.Item("DINCAP").Total + xCONCEPTOS.Item("DIASM").Total + xCONCEPTOS.Item("DIAST").Total)
			DF_VIG = IIf((DF_VIG < 0), 0, DF_VIG)
			DF_INCA_IMSS = IIf((DF_INCA_IMSS < 0), 0, DF_INCA_IMSS)
			DF_PEND = IIf((DF_PEND < 0), 0, DF_PEND)
			DF_IVT = IIf((DF_IVT < 0), 0, DF_IVT)
			DF_CVT = IIf((DF_CVT < 0), 0, DF_CVT)


			'>>>> Anteriormente se encontraban Gv y Pvd
			If mCONC.Capturado Then
				' Uses the first nonzero capture field, but only a Cap1 value is also added to
				' DNOM. In this captured branch, 52A is not written.
				If mCONC.Cap1 <> 0 Then
					mCONC.Total = mCONC.Cap1
					mCONCEPTOS("DNOM").Total += mCONC.Cap1
				ElseIf mCONC.Cap2 <> 0 Then
					mCONC.Total = mCONC.Cap2
				ElseIf mCONC.Cap3 <> 0 Then
					mCONC.Total = mCONC.Cap3
				Else
					mCONC.Total = 0
				End If
			Else
				' This threshold always uses SalarioMinimoDf, whatever AplicaUma says. Below it,
				' 52 becomes 0 and 52A keeps its earlier value.
				If xTRABAJADOR.SueldoDiario < (gPARAMS02.SalarioMinimoDf * 1.0452) Then  'Mientras: No hay salarios mayores a UMA
					mCONCEPTOS("52").Total = 0
				Else
					Dim Gv = (mCONCEPTOS.Item("DVAC").Total * mCONCEPTOS("21").Total + mCONCEPTOS("30").Total) / 365
					Dim Pvd = (mCONCEPTOS.Item("10").Total + mCONCEPTOS.Item("19").Total + mCONCEPTOS.Item("18").Total + mCONCEPTOS.Item("17").Total + mCONCEPTOS.Item("45").Total) / DiasDerechoIMSS
					Dim SalarioIntegrado = xTRABAJADOR.SueldoIntegrado
					' Picks the newest rate row dated on or before the period start date.
					' With no matching row, every rate stays 0 and the computed
					' contribution is 0. A null column also counts as 0.
					ROWS = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaInicial & "'", "FECHA DESC")
					If ROWS.Length > 0 Then
						ROW = ROWS(0)
						' The rate columns are percentages and are divided by 100 below. CVST and
						' IVST are Integer multiples of the base that cap the wage for the RT and
						' RT1 terms.
						CPT = IIf(Not IsDBNull(ROW("cpt")), ROW("cpt"), 0)
						PDT = IIf(Not IsDBNull(ROW("pdt")), ROW("pdt"), 0)
						CPTrabajador = IIf(Not IsDBNull(ROW("crpt")), ROW("crpt"), 0)
						IVT = IIf(Not IsDBNull(ROW("ivt")), ROW("ivt"), 0)
						CVT = IIf(Not IsDBNull(ROW("cvt")), ROW("cvt"), 0)
						CVST = IIf(Not IsDBNull(ROW("cvst")), ROW("cvst"), 0)
						IVST = IIf(Not IsDBNull(ROW("ivst")), ROW("ivst"), 0)
					End If
					' Only the part of the integrated wage above three times the base is charged.
					' With a wage of 500, a base of 100, CPT 0.4 and 14 days, this is 200 × 0.004
					' × 14 = 11.2; a wage below the threshold gives 0.
					Dim Cpd = (SalarioIntegrado - SalarioMinimoDF * 3) * (CPT / 100) * DF_VIG
					If Cpd < 0 Then Cpd = 0
					' Epd and ITPCP charge the full integrated wage with no cap.
					Dim Epd = SalarioIntegrado * (PDT / 100) * DF_PEND
					Dim ITPCP = SalarioIntegrado * (CPTrabajador / 100) * DF_INCA_IMSS
					Dim RT As Double
					' The wage is capped at IVST times the base. With IVST 25 and a base of 100,
					' the cap is 2500, so a wage of 3000 is charged as 2500 and a wage of 500 is
					' charged as 500. RT1 applies the same rule with CVST and CVT.
					If xTRABAJADOR.SueldoIntegrado >= IVST * SalarioMinimoDF Then
						RT = SalarioMinimoDF * IVST * (IVT / 100) * DF_IVT
					Else
						RT = xTRABAJADOR.SueldoIntegrado * (IVT / 100) * DF_IVT
					End If
					Dim RT1 As Double
					If xTRABAJADOR.SueldoIntegrado >= CVST * SalarioMinimoDF Then
						RT1 = SalarioMinimoDF * CVST * (CVT / 100) * DF_CVT
					Else
						RT1 = xTRABAJADOR.SueldoIntegrado * (CVT / 100) * DF_CVT
					End If
					If Cpd < 0 Then Cpd = 0
					' 52 holds the sum of all five parts, while 52A holds only the RT and RT1
					' portion. A later captured 52A in d_52A_IMSS_CESENTIA_VEJEZ_ replaces that
					' portion.
					mCONCEPTOS("52").Total = Cpd + Epd + ITPCP + RT + RT1
					mCONCEPTOS("52A").Total = RT + RT1
				End If
			End If
		Catch ex As System.Exception
			MessageBox.Show("d_52_IMSS_ : " & ex.Message)
		End Try

	End Function

	''' <summary>
	''' Same capture-only rule for 52A; it overrides the value d_52_Imss wrote only if it runs
	''' afterwards.
	''' </summary>
	Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODo As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		'Guarda Cap.........................................................................................
		Try

			With mCONCEPTOS
				If .Item("52A").Capturado Then
					.Item("52A").Total = .Item("52A").Cap1
				End If
				.Item("52A").Exento = 0
				.Item("52A").Gravado = 0
			End With


		Catch ex As System.Exception
			MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Same capture-only rule for 52D.
	''' </summary>
	Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODo As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		'Guarda Cap.........................................................................................
		Try
			With mCONCEPTOS
				If .Item("52D").Capturado Then
					.Item("52D").Total = .Item("52D").Cap1
				End If
				.Item("52D").Exento = 0
				.Item("52D").Gravado = 0
			End With
		Catch ex As System.Exception
			MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' A captured 53 amount is also written to 45, so both concepts match. Without a capture, 53
	''' simply mirrors the current 45 Total, which must already be computed.
	''' </summary>
	Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODo As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		'Guarda Cap.........................................................................................
		Try
			With mCONCEPTOS
				If .Item("53").Capturado Then
					.Item("53").Total = .Item("53").Cap1
					.Item("45").Total = .Item("53").Cap1
				Else
					.Item("53").Total = .Item("45").Total
				End If
			End With
		Catch ex As System.Exception
			MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
		End Try
	End Function
#End Region
End Class
