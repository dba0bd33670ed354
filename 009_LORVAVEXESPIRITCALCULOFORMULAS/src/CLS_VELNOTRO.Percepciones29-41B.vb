' Works out the per-period amounts for a set of payroll earnings concepts. Each method reads
' captured values (Cap1 to Cap3) or derives an amount, then splits it into Exento and Gravado on
' the same concept. Some methods also add the taxable part to a shared accumulator: PGR1 for the
' ordinary earnings, PGR2 for the year-end bonus, profit-sharing and retirement. Every method
' works in place on the CLS_COLLECTION_CONCEPTOS passed in, so a method that reads DNOM, DVAC,
' DINCAP or similar day counters needs those totals filled before it runs. Errors are caught and
' shown in a message box, which leaves any partly written values in the collection.
Option Strict Off
Option Explicit On

Partial Public Class CLS_VELNOTRO
	Implements I_FORMULARIO

	Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim mOBJETO As Object
		Try
			With mCONCEPTOS
				' Total is reset first, so when nothing was captured the concept adds 0 to PGR1
				' instead of a value left from an earlier run.
				.Item("29B").Total = 0
				If .Item("29B").Capturado = True Then
					.Item("29B").Total = .Item("29B").Cap1
				End If

				'**** Suma el total de las PERCEPCIONES GRAVADAS DEL TRABAJADOR ****"
				.Item("PGR1").Total = .Item("PGR1").Total + .Item("29B").Total

				' The whole amount is taxable, so Gravado always equals Total.
				.Item("29B").Exento = 0
				.Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
		End Try
	End Function

	Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim mOBJETO As Object
		Try
			With mCONCEPTOS

				'**** Asigna el Valor del Concepto ****"
				If .Item("29").Cap1 <> 0 Then
					' Captures are checked in order Cap1, Cap2, Cap3, and the first non-zero one
					' wins: Cap1=0, Cap2=500, Cap3=200 gives 500. When all three are zero, Total
					' is not reset and keeps whatever value it already had.
					.Item("29").Total = .Item("29").Cap1
				ElseIf .Item("29").Cap2 <> 0 Then
					.Item("29").Total = .Item("29").Cap2
				ElseIf .Item("29").Cap3 <> 0 Then
					.Item("29").Total = .Item("29").Cap3
				End If

				'**** Suma el total de las PERCEPCIONES GRAVADAS DEL TRABAJADOR ****"
				.Item("PGR1").Total = .Item("PGR1").Total + .Item("29").Total

				' No exempt part for this concept, so the full Total is taxable.
				.Item("29").Exento = 0
				.Item("29").Gravado = .Item("29").Total - .Item("29").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
		End Try
	End Function

	Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
		Dim mOBJETO As Object
		Try
			If mCONCEPTOS.Item("30").Capturado = True Then
				'**** Asigna el Valor del Concepto ****"
				If mCONCEPTOS.Item("30").Cap1 <> 0 Then
					' When captured, Cap1 is read as a number of days times the daily wage, for
					' example 15 × 400 = 6000. Cap2 is read as a direct amount and is used only
					' when Cap1 is zero.
					mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
				ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
					mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
				Else
					mCONCEPTOS.Item("30").Total = 0
				End If
			Else
				' When not captured, Cap1 is still treated as days, so a zero Cap1 gives a zero
				' Total.
				mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
			End If

			'**** Determina el Importe Exento ****"
			Dim mEXENTO As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA, MOD_GLOBAL.gPARAMS02.UMA_Diario * 30, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf * 30)
			' Exemption already used this year, taken from the annual accumulator of EX30, is
			' subtracted. The result is floored at zero so a used-up exemption never makes the
			' amount more taxable. Example: 100 × 30 = 3000, minus 1000 already used, leaves 2000.
			mEXENTO = mEXENTO - mANUALES.Item("EX30").AcumuladoAnual
			mEXENTO = IIf(mEXENTO < 0, 0, mEXENTO)

			'**** Suma el total de las PERCEPCIONES GRAVADAS DEL TRABAJADOR ****"
			If mCONCEPTOS.Item("30").Total > mEXENTO Then
				' The amount is over the remaining exemption, so only that exemption is exempt.
				' With Total 6000 and 2000 remaining, EX30 = 2000 and PGR2 grows by 4000.
				mCONCEPTOS.Item("EX30").Total = mEXENTO
				mCONCEPTOS.Item("PGR2").Total = mCONCEPTOS.Item("PGR2").Total + (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
				mCONCEPTOS.Item("30").Exento = mEXENTO
				mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
			Else
				' Here the amount fits within the exemption, so all of it is exempt and PGR2 grows
				' by 0.
				mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
				mCONCEPTOS.Item("PGR2").Total = mCONCEPTOS.Item("PGR2").Total + (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
				mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
				mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
			End If

		Catch ex As Exception
			MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Computes the year-end bonus inside a regular payroll period, either from a captured amount
	''' or from a days-per-year factor times the days paid. The exempt part uses the same
	''' remaining-annual-exemption rule as p_30_AGUINALDO_. Unlike that method, it does not add to
	''' PGR2.
	''' </summary>
	Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
																										ByVal mPERIODO As CLS_PERIODO, _
																										ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
																										ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
		Dim mOBJETO As Object
		Try
			With mCONCEPTOS
				'**** Determina el Importe Exento ****'
				Dim mEXENTO As Double = CDbl(IIf(.Item("30").Exento_UMA, MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)) * 30
				mEXENTO = mEXENTO - mANUALES.Item("EX30").AcumuladoAnual
				mEXENTO = IIf(mEXENTO < 0, 0, mEXENTO)

				' Number of days in the month where the period starts. It is used only to detect
				' 31-day months for the extra bonus day.
				Dim mDIASMES As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

				If .Item("30").Capturado Then
					' A captured amount is taken as-is from Cap1, not multiplied by the wage.
					.Item("30").Total = .Item("30").Cap1

					' The comparison is strict, but a Total equal to the exemption reaches the
					' Else branch and gets the same split: all exempt, Gravado 0.
					If mEXENTO > .Item("30").Total Then
						.Item("30").Exento = .Item("30").Total
						.Item("30").Gravado = 0
					Else
						.Item("30").Exento = mEXENTO
						.Item("30").Gravado = .Item("30").Total - mEXENTO
					End If
					' EX30 mirrors the exempt amount so later processes can accumulate it into the
					' annual exemption used.
					.Item("EX30").Total = .Item("30").Exento
				Else
					' mBONO adds one extra paid day only when all five tests hold. The tests are a
					' 31-day month, a period category starting with Q, a month-end period, a
					' worker type starting with C, and the PagoConfianza setting on.
					Dim mBONO As Integer = 0

					If mDIASMES = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True _
						And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And MOD_GLOBAL.gPARAMS02.PagoConfianza Then
						mBONO = 1
					End If

					' Full years worked, counted up to the hiring anniversary, plus 1 so the
					' first year is 1; joining in December with a period ending the next
					' January gives 0 + 1 = 1.
					Dim mANTIGUEDAD As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
					' Looks up the bonus days for this worker type and seniority year in the
					' integration-factor table. Both values are compared as text in the DataTable
					' filter.
					Dim mTIPOSDE As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'")
					Dim mDIASXANTI As Double
					' When no row matches, mDIASXANTI stays 0, so the computed Total is 0.
					If mTIPOSDE.Length > 0 Then
						' CInt makes the table value whole, but / is floating division, so 15 days
						' gives 15 / 365 ≈ 0.0411 bonus days per day worked.
						mDIASXANTI = CInt(mTIPOSDE(0).Item("dias_aguinaldo")) / 365
					End If
					' Cap1 is overwritten with the per-day factor. A later read of Cap1 sees this
					' factor, not a captured amount.
					.Item("30").Cap1 = mDIASXANTI
					' Factor times days paid (DNOM plus DPEND plus the possible extra day) times
					' daily wage. Example: 0.0411 × (15 + 0 + 1) × 400 ≈ 263.01.
					.Item("30").Total = mDIASXANTI * (.Item("DNOM").Total + .Item("DPEND").Total + mBONO) * mTRABAJADOR.SueldoDiario

					'**** Suma el total de las PERCEPCIONES GRAVADAS DEL TRABAJADOR ****'
					If mEXENTO > .Item("30").Total Then
						.Item("30").Exento = .Item("30").Total
						.Item("30").Gravado = 0
					Else
						.Item("30").Exento = mEXENTO
						.Item("30").Gravado = .Item("30").Total - mEXENTO
					End If
					.Item("EX30").Total = .Item("30").Exento
				End If

			End With
		Catch ex As Exception
			MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Profit-sharing payment. It is taken only from captures, and its exemption is a flat 15 days
	''' of UMA or minimum wage, with no subtraction for amounts already exempted this year.
	''' </summary>
	Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim mOBJETO As Object
		Try
			With mCONCEPTOS
				'**** Asigna el Valor del Concepto ****"
				If .Item("31").Capturado = True Then
					' Only when captured is Total set, from the first non-zero capture, or 0 if
					' all are zero. When not captured, the Total already in the collection is
					' used.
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

				'**** Determina el Importe Exento ****"
				Dim mEXENTO As Double = IIf(.Item("31").Exento_UMA, MOD_GLOBAL.gPARAMS02.UMA_Diario * 15, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf * 15)

				'**** Suma el total de las PERCEPCIONES GRAVADAS DEL TRABAJADOR ****"
				If .Item("31").Total > mEXENTO Then
					' For a Total of 2000 with an exemption of 1500, EX31 = 1500 and PGR2 grows by
					' 500.
					.Item("EX31").Total = mEXENTO
					.Item("PGR2").Total = .Item("PGR2").Total + (.Item("31").Total - .Item("EX31").Total)
					.Item("31").Exento = mEXENTO
					.Item("31").Gravado = .Item("31").Total - .Item("31").Exento
				Else
					' A Total at or below the exemption is fully exempt and adds 0 to PGR2.
					.Item("EX31").Total = .Item("31").Total
					.Item("PGR2").Total = .Item("PGR2").Total + (.Item("31").Total - .Item("EX31").Total)
					.Item("31").Exento = .Item("31").Total
					.Item("31").Gravado = .Item("31").Total - .Item("31").Exento
				End If

			End With
		Catch ex As Exception
			MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
		End Try
	End Function

	Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim mOBJETO As Object
		Try
			With mCONCEPTOS
				'**** Asigna el Valor del Concepto ****"
				If .Item("31A").Capturado = True Then
					' Only Cap1 is read. When not captured, Total keeps its existing value, and
					' that value is still added to PGR1.
					.Item("31A").Total = .Item("31A").Cap1
				End If

				'**** Suma el total de las PERCEPCIONES GRAVADAS DEL TRABAJADOR ****"
				.Item("PGR1").Total = .Item("PGR1").Total + .Item("31A").Total

				' Treated as fully taxable.
				.Item("31A").Exento = 0
				.Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
		End Try
	End Function

	Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim mOBJETO As Object
		Try
			With mCONCEPTOS
				'**** Asigna el Valor del Concepto ****"
				If mCONCEPTOS.Item("32B").Capturado Then
					' Cap1 wins over Cap2, and both zero gives 0. Cap3 is not considered for this
					' concept.
					If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
						mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
					ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
						mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
					Else
						mCONCEPTOS.Item("32B").Total = 0
					End If
				End If

				'**** Suma el total de las PERCEPCIONES GRAVADAS DEL TRABAJADOR ****"
				.Item("PGR2").Total = .Item("PGR2").Total + .Item("32B").Total

				' No exempt part, so the whole amount counts as taxable.
				mCONCEPTOS.Item("32B").Exento = 0
				mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
		End Try
	End Function

	Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
																				 ByVal mPERIODO As CLS_PERIODO, _
																				 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
																				 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
																				 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
																				 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Dim mOBJETO As Object
		Try
			With mTRABAJADOR
				'Capturar premio puntual
				Dim mCAP2G As Double = mCONCEPTOS.Item("02G").Cap1
				Dim mCAPFA As Double = mCONCEPTOS.Item("02G").Cap2
				Dim mCAPRE As Double = mCONCEPTOS.Item("02G").Cap3
				Dim mDIASVAC As Double = mCONCEPTOS.Item("DVAC").Total
				Dim mCAPDOMINGO As Double = mCONCEPTOS.Item("02T").Cap1
				Dim mDIASINCP As Double = mCONCEPTOS.Item("DINCAP").Total
				Dim mDIASTOT As Double = 0
				Dim w_str As String = "(cve146='" & .Clave.Trim & "') and (fha194>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='I' or tipo='S')"
				' Only the number of matching rows is used. Any match cancels the prize.
				Dim mFALTAS As Double = gdtFALTAS.Select(w_str).Length
				Dim mSALMIN02 As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
				Dim mSALMIN03 As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
				' Days lost to incapacity and the DIASM and DIAST counters are subtracted from the
				' days paid.
				mDIASTOT = mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total
				' Active days are nominal plus vacation plus SEPD, minus the days lost, floored at
				' zero. Example: 7 + 0 + 0 − 1 = 6.
				Dim mDIASACT As Double = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total - mDIASTOT
				mDIASACT = IIf(mDIASACT < 0, 0, mDIASACT)
				' Cap on the computed prize: the daily UMA or minimum wage times active days, for
				' example 100 × 6 = 600.
				Dim mLIMAPA As Double = (mSALMIN02 * mDIASACT)
				' Period length used to prorate a fixed prize: 7 for categories starting with S,
				' otherwise 15.
				Dim mDIAS As Double = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 7, 15)
				Dim mPUNTUALIDAD As CLS_CONCEPTO = mCONCEPTOS.Item("40")

				With mPUNTUALIDAD
					If .Capturado = True Then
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
						' Workers whose key appears in the Trab_p_punt list, wrapped in commas,
						' are skipped. The list must therefore carry leading and trailing commas.
						' Exit Function here leaves Total, Exento and Gravado exactly as they
						' were.
						If InStr(gPARAMS02.Trab_p_punt, "," & mTRABAJADOR.Clave.Trim & ",") Then
							Exit Function
						End If
						'**** Determina el Premio de Puntualidad para el trabajador "SINDICALIZADO" ****"
						If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
							' Exactly one of the two settings must be set. A fixed amount is
							' prorated, for example 150 / 7 × 6 ≈ 128.57. A wage percentage is
							' applied per day, for example 400 × 0.1 × 6 = 240. When both or
							' neither are set, Total is not changed.
							If gPARAMS02.PremioPuntualidadSc > 0 And gPARAMS02.PremioPuntualidadSp = 0 Then
								.Total = (gPARAMS02.PremioPuntualidadSc / mDIAS * mDIASACT)
							End If
							If gPARAMS02.PremioPuntualidadSc = 0 And gPARAMS02.PremioPuntualidadSp > 0 Then
								.Total = mTRABAJADOR.SueldoDiario * gPARAMS02.PremioPuntualidadSp * mDIASACT
							End If
						End If
						'**** Determina el Premio de Puntualidad para el trabajador "CONFIANZA" ****"
						If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
							If gPARAMS02.PremioPuntualidadCc > 0 And gPARAMS02.PremioPuntualidadCp = 0 Then
								.Total = (gPARAMS02.PremioPuntualidadCc / mDIAS * mDIASACT)
							End If
							If gPARAMS02.PremioPuntualidadCc = 0 And gPARAMS02.PremioPuntualidadCp > 0 Then
								.Total = mTRABAJADOR.SueldoDiario * gPARAMS02.PremioPuntualidadCp * mDIASACT
							End If
						End If
						' The computed prize is capped at mLIMAPA. Captured amounts skip this cap.
						If .Total >= mLIMAPA Then
							.Total = mLIMAPA
						End If
					End If
					' Any absence, vacation, incapacity, Sunday capture, non-zero 02G Cap1 or
					' Cap2, or 02G Cap3 above 5 sets the prize to zero. This also applies to
					' captured amounts.
					If mFALTAS > 0 Or mDIASVAC > 0 Or mDIASINCP > 0 Or mCAPDOMINGO > 0 Or mCAP2G > 0 Or mCAPFA > 0 Or mCAPRE > 5 Then
						.Total = 0
					End If
					' The prize is fully taxable. This method sets Gravado but adds nothing to
					' PGR1.
					.Exento = 0
					.Gravado = .Total - .Exento
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
		End Try
	End Function

	Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
																							ByVal mPERIODO As CLS_PERIODO, _
																							ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
																							ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
																							ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
																							ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Dim mOBJETO As Object
		Try
			With mCONCEPTOS
				'**** Asigna el Valor del Concepto ****'
				If .Item("40B").Capturado Then
					' When not captured, Total keeps its existing value and is still added to
					' PGR1.
					.Item("40B").Total = .Item("40B").Cap1
				End If

				'**** Suma el total de las PERCEPCIONES GRAVADAS DEL TRABAJADOR ****'
				.Item("PGR1").Total = .Item("PGR1").Total + .Item("40B").Total

				' Entire amount is taxable.
				.Item("40B").Exento = 0
				.Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Attendance prize, computed like p_40_PremioPuntualidad with the 41 settings and the
	''' Trab_p_asis skip list, but with fewer disqualifiers.
	''' </summary>
	Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
																				ByVal mPERIODO As CLS_PERIODO, _
																				ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
																				ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
																				ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
																				ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Dim mOBJETO As Object
		Try
			With mTRABAJADOR
				Dim mCAP2G As Double = mCONCEPTOS.Item("02G").Cap1
				Dim mCAPFA As Double = mCONCEPTOS.Item("02G").Cap2
				Dim mCAPRE As Double = mCONCEPTOS.Item("02G").Cap3
				Dim mDIASVAC As Double = mCONCEPTOS.Item("DVAC").Total
				Dim mCAPDOMINGO As Double = mCONCEPTOS.Item("02T").Cap1
				' Here the incapacity disqualifier reads the DINCAP capture (Cap1), while the
				' active-day count below still uses the DINCAP Total.
				Dim mDIASINCP As Double = mCONCEPTOS.Item("DINCAP").Cap1
				Dim mDIASTOT As Double = 0
				Dim w_str As String = "(cve146='" & .Clave.Trim & "') and (fha194>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='I' or tipo='S')"
				Dim mFALTAS As Double = gdtFALTAS.Select(w_str).Length
				Dim mSALMIN02 As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
				Dim mSALMIN03 As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

				mDIASTOT = mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total

				Dim mDIASACT As Double = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total - mDIASTOT
				mDIASACT = IIf(mDIASACT < 0, 0, mDIASACT)
				Dim mLIMAPA As Double = (mSALMIN02 * mDIASACT)
				Dim mDIAS As Double = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 7, 15)
				Dim mASISTENCIA As CLS_CONCEPTO = mCONCEPTOS.Item("41")

				With mASISTENCIA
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
						' Listed workers are skipped, and Exit Function leaves the concept's
						' values untouched.
						If InStr(gPARAMS02.Trab_p_asis, "," & mTRABAJADOR.Clave.Trim & ",") Then
							Exit Function
						End If
						'**** Determina el Premio de Asistencia para el trabajador "SINDICALIZADO" ****"
						If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
							' The same one-setting-only rule applies: prorated fixed amount or
							' wage percentage per active day. With both or neither set, Total is
							' unchanged.
							If gPARAMS02.PremioAsistenciaSc > 0 And gPARAMS02.PremioAsistenciaSp = 0 Then
								.Total = (gPARAMS02.PremioAsistenciaSc / mDIAS * mDIASACT)
							End If
							If gPARAMS02.PremioAsistenciaSc = 0 And gPARAMS02.PremioAsistenciaSp > 0 Then
								.Total = mTRABAJADOR.SueldoDiario * gPARAMS02.PremioAsistenciaSp * mDIASACT
							End If
						End If
						'**** Determina el Premio de Asistencia para el trabajador "CONFIANZA" ****"
						If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
							If gPARAMS02.PremioAsistenciaCc > 0 And gPARAMS02.PremioAsistenciaCp = 0 Then
								.Total = (gPARAMS02.PremioAsistenciaCc / mDIAS * mDIASACT)
							End If
							If gPARAMS02.PremioAsistenciaCc = 0 And gPARAMS02.PremioAsistenciaCp > 0 Then
								.Total = mTRABAJADOR.SueldoDiario * gPARAMS02.PremioAsistenciaCp * mDIASACT
							End If
						End If
						' The computed amount is capped at base wage times active days. Captured
						' amounts are not capped.
						If .Total >= mLIMAPA Then
							.Total = mLIMAPA
						End If
					End If
					' Only absences, vacation days or captured incapacity cancel this prize. The
					' 02G and Sunday captures read above do not.
					If mFALTAS > 0 Or mDIASVAC > 0 Or mDIASINCP > 0 Then
						.Total = 0
					End If
					' Gravado equals Total. No accumulator is updated in this method.
					.Exento = 0
					.Gravado = .Total - .Exento
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
		End Try
	End Function

	Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
																							ByVal mPERIODO As CLS_PERIODO, _
																							ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
																							ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
																							ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
																							ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Dim mOBJETO As Object
		Try
			With mCONCEPTOS
				'**** Asigna el Valor del Concepto ****"
				If .Item("41A").Capturado Then
					' Cap2 takes precedence. Otherwise Cap1 is used even when it is zero.
					If .Item("41A").Cap2 <> 0 Then
						.Item("41A").Total = .Item("41A").Cap2
					Else
						.Item("41A").Total = .Item("41A").Cap1
					End If
				End If

				'**** Suma el total de las PERCEPCIONES GRAVADAS DEL TRABAJADOR ****'
				.Item("PGR1").Total = .Item("PGR1").Total + .Item("41A").Total

				' No exempt part for this concept.
				.Item("41A").Exento = 0
				.Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento

			End With
		Catch ex As Exception
			MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
		End Try
	End Function

	Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
																						 ByVal mPERIODO As CLS_PERIODO, _
																						 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
																						 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
																						 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
																						 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Dim mOBJETO As Object
		Try
			With mCONCEPTOS
				'**** Asigna el Valor del Concepto ****"
				If .Item("41B").Capturado Then
					' When not captured, Total keeps its existing value, and that value is still
					' added to PGR1.
					.Item("41B").Total = .Item("41B").Cap1
				End If

				'**** Suma el total de las PERCEPCIONES GRAVADAS DEL TRABAJADOR ****'
				.Item("PGR1").Total = .Item("PGR1").Total + .Item("41B").Total

				' Fully taxable, so Gravado equals Total.
				.Item("41B").Exento = 0
				.Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento

			End With

		Catch ex As Exception
			MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
		End Try
	End Function

End Class
