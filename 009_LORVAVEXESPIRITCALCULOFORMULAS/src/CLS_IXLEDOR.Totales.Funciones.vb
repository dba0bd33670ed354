' Computes a worker's payroll totals for a period by reading and writing the Total of coded
' concepts in one shared concept collection. Summary methods add up the per-concept totals by type
' ("D" deductions, "P" perceptions) into summary concepts such as DEDU, EXEN, 2%SN and BIETU.
' Payment methods then split net pay, PERC minus DEDU, into card, cheque or cash concepts by the
' worker's payment type. The methods read each other's results, so DEDU must be filled before the
' net-pay methods and EXEN before c_EXEN_DEDUCIBLE_. Each method catches its own exceptions and
' shows a message box, so writes made before a failure stay in place.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports ConsoftCore.v5_2_5_2
Imports ConsoftLogic.v5_2_5_2
Imports Procnasa.v5_2_5_2
Imports System.Data.OleDb
Imports Microsoft

Partial Public Class CLS_IXLEDOR
	Implements I_FORMULARIO


	Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
									ByVal mPERIODO As CLS_PERIODO, _
									ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
		
			Dim mCONCEPTO As CLS_CONCEPTO
			
			' DEDU is reset first so that a rerun starts from zero instead of adding onto the
			' previous result.
			mCONCEPTOS.Item("DEDU").Total = 0
			
			For Each mCONCEPTO In mCONCEPTOS
				
				' Only deduction concepts flagged Totaliza are counted; for example, totalizing
				' deductions of 120 and 30 give DEDU 150. The type is trimmed but compared
				' case-sensitively.
				If mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza = True Then
					mCONCEPTOS.Item("DEDU").Total += mCONCEPTO.Total							
				End If
				
			Next			
			
		Catch eEX As Exception
			MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & eEX.Message)
		End Try
	End Function

	Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
		ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				
				Dim mPERCEPCIONES As Double = .Item("PERC").Total
				Dim mDEDUCCIONES As Double = .Item("DEDU").Total
				
				' Net pay can be negative; for example, PERC 5000 and DEDU 1200 give 3800.
				Dim mIMPORTE As Double = mPERCEPCIONES - mDEDUCCIONES
				
				' All three payment concepts are cleared so that only one holds the net amount. A
				' TipoPago other than TARJETA, CHEQUE or EFECTIVO leaves all three at zero.
				.Item("CHEQ").Total = 0
				.Item("TOTA").Total = 0
				.Item("TARJ").Total = 0
				
				' The payment type is trimmed and upper-cased, so "tarjeta " matches.
				If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
					.Item("TARJ").Total = mIMPORTE
				ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
					.Item("CHEQ").Total = mIMPORTE
				ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
					.Item("TOTA").Total = mIMPORTE
				End If
				
			End With
		Catch eEX As Exception
			MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & eEX.Message)
		End Try
	End Function

	Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
	   ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				
				Dim mPERCEPCIONES As Double = .Item("PERC").Total
				Dim mDEDUCCIONES As Double = .Item("DEDU").Total
				
				Dim mIMPORTE As Double = mPERCEPCIONES - mDEDUCCIONES
				
				' SOBREGIROS
				If mCONCEPTOS.Item("DEDU").Total <> 0 Then
					
					' When DEDU is nonzero, an overdraft is registered with the net amount, even
					' when that amount is positive. SGIRO then gets the shortfall as a positive
					' number: a net of -250 gives SGIRO 250. When DEDU is zero, SGIRO keeps its
					' previous value.
					CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mIMPORTE, mPERIODO.Clave.Trim)

					If mIMPORTE < 0 Then
						
						Dim mIMPORTE2 As Double = mIMPORTE * -1
						
						.Item("SGIRO").Total = mIMPORTE2 'El sobregiro se construye con la diferencia de lo que debio pagar y el cheque 102
						
					Else
						.Item("SGIRO").Total = 0
					End If
					
				End If
				
				.Item("CHEQ").Total = 0
				.Item("TOTA").Total = 0
				.Item("TARJ").Total = 0
				
				If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
					' The net amount is written unchanged, so a negative net appears here as well
					' as in SGIRO.
					.Item("TARJ").Total = mIMPORTE
				ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
					.Item("CHEQ").Total = mIMPORTE
				ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
					.Item("TOTA").Total = mIMPORTE
				End If
				
			End With
		Catch eEX As Exception
			MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & eEX.Message)
		End Try
	End Function

	Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
									ByVal mPERIODO As CLS_PERIODO, _
									ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			
			' Only card and cheque workers are affected; for others CHEQ1 keeps its earlier value.
			' It subtracts only concepts 51, 59, 65 and REDO, not DEDU: PERC 1000 with 100, 0, 50
			' and 10 gives 840.
			If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
				With mCONCEPTOS
					.Item("CHEQ1").Total = _
					   (.Item("PERC").Total) - _
					   (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
				End With
			End If			
			
		Catch eEX As Exception
			MessageBox.Show("c_CHEQ1_ : " & eEX.Message)
		End Try
	End Function

	Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
									ByVal mPERIODO As CLS_PERIODO, _
									ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			
			' Only cash workers get TOTA. Unlike the net-pay methods, this one does not clear CHEQ
			' or TARJ.
			If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
				With mCONCEPTOS
					.Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
				End With
			End If
			
		Catch eEX As Exception
			MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & eEX.Message)
		End Try
	End Function

	Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
								   ByVal mPERIODO As CLS_PERIODO, _
								   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try

			'****************************************************
			'SE CALCULA EL TOTAL DE EXENTOS DE LA NOMNA PARA EXEN
			'****************************************************
			
			Dim mCONCEPTO As CLS_CONCEPTO
			Dim mEXENTOS_NOMINA As Double = 0
			
			For Each mCONCEPTO In mCONCEPTOS
				
				
				'POR SER DE PRUEBA SE AGREGÓ PERDIDA DE COMPENSACIÓN IMSS Y CONSERVA LAS PERCEPCIONES
				If (mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0) Or mCONCEPTO.Clave.Trim = "49" Then

				
					mEXENTOS_NOMINA = mEXENTOS_NOMINA + mCONCEPTO.Exento
					
				End If
			Next

			'ENVIA LITERAL __ EXENTOS
			mCONCEPTOS.Item("EXEN").Total = mEXENTOS_NOMINA


		Catch eEX As Exception
			MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & eEX.Message)
		End Try
	End Function

	Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
									ByVal mPERIODO As CLS_PERIODO, _
									ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			
			'*******************************************************************
			'CALCULAR EXN2PTM 25% DE SUBSIDO DE EXENTOS QUE SE LE DA AL TRABAJADOR
			'*******************************************************************
			
			With mCONCEPTOS

				' The factor is a percentage: 25 with EXEN 800 gives EXDED 200 and EXNDE 600. A
				' zero factor skips the block and leaves both concepts unchanged.
				If gPARAMS02.FactorSubcidio <> 0 Then
					
					Dim mpctsubs As Double = gPARAMS02.FactorSubcidio / 100
					Dim mEXDED As Double = .Item("EXEN").Total * mpctsubs
					Dim mEXNDE As Double = .Item("EXEN").Total - mEXDED
					
					.Item("EXDED").Total = mEXDED
					.Item("EXNDE").Total = mEXNDE
					
				End If
				
			End With		
			
		Catch eEX As Exception
			MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & eEX.Message)
		End Try
	End Function


	Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
									  ByVal mPERIODO As CLS_PERIODO, _
									  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try

			GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

		Catch eEX As Exception
			MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & eEX.Message)
		End Try
	End Function


	Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
									  ByVal mPERIODO As CLS_PERIODO, _
									  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			
			Dim mCONCEPTO As CLS_CONCEPTO
			
			' The three accumulators are reset before the loop adds into them.
			mCONCEPTOS.Item("2%SN").Total = 0
			mCONCEPTOS.Item("B2%N").Total = 0
			mCONCEPTOS.Item("BIETU").Total = 0
			
			For Each mCONCEPTO In mCONCEPTOS
				
				'2 PORCIENTO SOBRE NOMINA
				
				Dim mCLAVE As String = mCONCEPTO.Clave.Trim & ","
				
				' The concept key gets a trailing comma, and the parameter list is stripped of
				' spaces and wrapped in commas. The search for ",key," then matches whole keys
				' only, so "1" does not match "10". For example, "01, 05" becomes ",01,05," and
				' key 05 is found. The concept must also be a totalizing perception with a nonzero
				' total.
				If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & mCLAVE) And mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 And mCONCEPTO.Totaliza = True Then
					' The rate parameter is multiplied as it stands, so it must be held as a
					' fraction; a total of 1000 with 0.02 adds 20.
					mCONCEPTOS.Item("2%SN").Total += mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
					mCONCEPTOS.Item("B2%N").Total += mCONCEPTO.Total
				End If
								
				' BIETU uses the same whole-key match but no type, Totaliza or nonzero filter.
				If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCONCEPTO.Clave.Trim & ",") <> 0 Then
					mCONCEPTOS.Item("BIETU").Total += mCONCEPTO.Total
				End If
				
			Next
			
		Catch eEX As Exception
			MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & eEX.Message)
		End Try
		
	End Function

	Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
	   ByVal mPERIODO As CLS_PERIODO, _
	   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			
			mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
			mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
			
			' Only the concept for the worker's payment group is zeroed. Any type other than card
			' or cheque, including blank, zeroes TOTA.
			If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
				mCONCEPTOS.Item("CHEQ").Total = 0
			Else
				mCONCEPTOS.Item("TOTA").Total = 0
			End If				
			
		Catch eEX As Exception
			MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & eEX.Message)
		End Try
	End Function


	Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
	   ByVal mPERIODO As CLS_PERIODO, _
	   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			
			With mPERIODO
				
				Dim mDIASDELMES As Double = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
				Dim mDIASDEINCAPACIDAD As Double = mCONCEPTOS.Item("50").Total
				
			End With
			
			With mCONCEPTOS
				
				Dim mdblPERCEPCION As Double
				
				' Runs only when 01A has some captured value. Cap1 is converted at the exchange
				' rate: 100 at 20 gives 2000, and half of that, 1000, is the base for concept 61.
				' When only Cap2 is set, neither branch runs, so the base stays 0 and the 01A
				' total is unchanged.
				If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
					
					If .Item("01A").Cap1 <> 0 Then
						.Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
						mdblPERCEPCION = .Item("01A").Total / 2
					ElseIf .Item("01A").Cap3 <> 0 Then
						.Item("01A").Total = .Item("01A").Cap3
						mdblPERCEPCION = .Item("01A").Total / 2
					End If
					
					
					' Concept 61 takes its first nonzero capture. Otherwise it defaults to the
					' base minus 65A, and that default is written back into Cap1 as a captured
					' incidence, so later runs take the Cap1 branch.
					If .Item("61").Cap1 <> 0 Then
						.Item("61").Total = .Item("61").Cap1
					ElseIf .Item("61").Cap2 <> 0 Then
						.Item("61").Total = .Item("61").Cap2
					ElseIf .Item("61").Cap3 <> 0 Then
						.Item("61").Total = .Item("61").Cap3
					Else
						.Item("61").Total = mdblPERCEPCION - .Item("65A").Total
						.Item("61").Cap1 = .Item("61").Total
						.Item("61").Capturado = True
						.Item("61").InsertIncidencia(mTRABAJADOR.Clave)
					End If
					
					
					' A captured Cap1 for 50 is reduced by CHEQ and saved again on every run: 500
					' with CHEQ 200 becomes 300, then 100 on a second run. CHEQ must already be
					' computed.
					If .Item("50").Cap1 <> 0 Then
						.Item("50").Cap1 = .Item("50").Cap1 - .Item("CHEQ").Total
						.Item("50").Total = .Item("50").Cap1
						.Item("50").Capturado = True
						.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
					ElseIf .Item("50").Cap2 <> 0 Then
						.Item("50").Total = .Item("50").Cap2
					ElseIf .Item("50").Cap3 <> 0 Then
						.Item("50").Total = .Item("50").Cap3
					Else
						' The default for 50 is the 61 total minus CHEQ, saved as a captured
						' incidence like 61.
						.Item("50").Cap1 = .Item("61").Total - .Item("CHEQ").Total
						.Item("50").Total = .Item("50").Cap1
						.Item("50").Capturado = True
						.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
					End If
					
				End If
				
			End With
			
		Catch eEX As Exception
			MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & eEX.Message)
		End Try
	End Function

	'0 - NO EJECUTAR
	'1 - EJECUTAR (CALCULO INICIAL Y CAMBIO DE SUELDOS Y DIAS)
	'2 - EJECUTAR (CAMBIO POR INCIDENCNIA)
	
	Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
	   ByVal mPERIODO As CLS_PERIODO, _
	   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			
			Dim mCONCEPTO As CLS_CONCEPTO
			
			For Each mCONCEPTO In mCONCEPTOS
				
				Dim mINCIDE As Boolean = InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) <> 0
				
			Next
			
		Catch eEX As Exception
			MessageBox.Show("c_IETU() : " & eEX.Message)
		End Try
	End Function

	Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
	   ByVal mPERIODO As CLS_PERIODO,
	   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
	   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
	   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
	   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
	   ByVal Operacion As String)
		Try

			Dim mCONCEPTO As CLS_CONCEPTO

			For Each mCONCEPTO In mCONCEPTOS

				' Only perceptions whose total is still zero are processed, so computed totals are
				' kept. Captured ones take the first nonzero of Cap1, Cap2, Cap3; uncaptured ones
				' stay at zero.
				If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0 Then
					If mCONCEPTO.Capturado = True Then
						If mCONCEPTO.Cap1 <> 0 Then
							mCONCEPTO.Total = mCONCEPTO.Cap1
						ElseIf mCONCEPTO.Cap2 <> 0 Then
							mCONCEPTO.Total = mCONCEPTO.Cap2
						ElseIf mCONCEPTO.Cap3 <> 0 Then
							mCONCEPTO.Total = mCONCEPTO.Cap3
						Else
							mCONCEPTO.Total = 0
						End If
					End If
					mCONCEPTO.Exento = 0
					' The whole total is taxable only when ClaseCon is exactly "NORMAL"; nothing
					' is exempt here.
					mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)
				End If
				
			Next

		Catch eEX As Exception

			MessageBox.Show("fnAplicaPercepciones : " & eEX.Message)

		End Try
	End Sub

	Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO,
										 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			' The taxable part, Total minus Exento, is added to PGR1, PGR2 or PGR3 for rule codes
			' 80, 86 and 79; other codes add nothing. Nothing is reset here, so repeated calls
			' keep adding.
			Select Case mCONCEPTO.Reglamento
				Case 80
					mCONCEPTOS.Item("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
				Case 86
					mCONCEPTOS.Item("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
				Case 79
					mCONCEPTOS.Item("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
			End Select

		Catch eEX As Exception
			MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & eEX.Message)
		End Try
	End Sub

	Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                          ByVal AplicaSaldos As Boolean,
                          ByVal Operacion As String)
		Try

			Dim mCONCEPTO As CLS_CONCEPTO

			For Each mCONCEPTO In mCONCEPTOS

				' Every deduction is processed whatever its current total. A capture overrides the
				' total. Uncaptured concepts that track a balance are recomputed only when
				' AplicaSaldos is true; the rest keep their total.
				If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
					If mCONCEPTO.Capturado = True Then
						If mCONCEPTO.Cap1 <> 0 Then
							mCONCEPTO.Total = mCONCEPTO.Cap1
						ElseIf mCONCEPTO.Cap2 <> 0 Then
							mCONCEPTO.Total = mCONCEPTO.Cap2
						ElseIf mCONCEPTO.Cap3 <> 0 Then
							mCONCEPTO.Total = mCONCEPTO.Cap3
						Else
							mCONCEPTO.Total = 0
						End If
					Else
						If AplicaSaldos AndAlso mCONCEPTO.IsManejaSaldo Then
							fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
						End If
					End If
					' Deductions never carry exempt or taxable amounts.
					mCONCEPTO.Exento = 0
					mCONCEPTO.Gravado = 0
				End If

			Next

		Catch eEX As Exception

			MessageBox.Show("fnAplicaSaldoSyDeducciones : " & eEX.Message)

		End Try
	End Sub

	''' <summary>
	''' Returns this year's anniversary if it is already past or falls today, otherwise last
	''' year's.
	''' </summary>
	Public Function fnUltimoAniversario(ByVal FechaIngreso As DateTime) As DateTime
		Dim mdate As New DateTime
		Dim mdatestring As String

		Dim mday, mmonth As Integer

		mmonth = FechaIngreso.Month
		mday = FechaIngreso.Day

		' A hire date of 29 February falls back to the 28th in a non-leap year, since the 29th
		' would fail to parse.
		If mmonth = 2 And mday = 29 Then
			'entonces si es bisiesto el siguiente, si no hay, se regresa un día
			If Not Date.IsLeapYear(Date.Now.Year) Then
				mdatestring = (mday - 1) & "/" & mmonth & "/" & Date.Now.Year.ToString
			Else
				mdatestring = mday & "/" & mmonth & "/" & Date.Now.Year.ToString
			End If
		Else
			mdatestring = mday & "/" & mmonth & "/" & Date.Now.Year.ToString
		End If

		' The string is built as day/month/year and is parsed in that order, whatever the culture.
		mdate = Date.ParseExact(mdatestring, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
		' DateDiff counts days from the anniversary to now, so an anniversary falling today gives
		' 0 and counts as past. A hire on 15 March checked on 10 March gives a negative count and
		' falls through to last year.
		If CInt(DateDiff(DateInterval.Day, mdate, Date.Now)) >= 0 Then
			Return mdate
		Else
			' The same leap-day fallback is applied to the previous year.
			If mmonth = 2 And mday = 29 Then
				'entonces si es bisiesto el siguiente, si no hay, se regresa un día
				If Not Date.IsLeapYear(Date.Now.Year - 1) Then
					mdatestring = (mday - 1) & "/" & mmonth & "/" & (Date.Now.Year - 1)
				Else
					mdatestring = mday & "/" & mmonth & "/" & (Date.Now.Year - 1)
				End If
			Else
				mdatestring = mday & "/" & mmonth & "/" & (Date.Now.Year - 1)
			End If
			mdate = Date.ParseExact(mdatestring, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
			Return mdate
		End If
	End Function
    End Class			
			
