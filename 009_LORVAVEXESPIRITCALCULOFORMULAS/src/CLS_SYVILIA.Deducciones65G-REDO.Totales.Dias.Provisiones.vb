' Fills in payroll concept totals for one worker and period by writing into the shared concept
' collection: deduction concepts take a captured amount, day concepts derive worked, vacation,
' paternity, absence and incapacity days, and the employer-side methods split social welfare into
' exempt and taxable parts and build an IMSS provision. The methods pass results to each other
' only through the Total of keyed items in mCONCEPTOS, so call order matters: DVAC and DPXP before
' DVIG, then DAUS and DINCAP (which subtract from DVIG), DVIG/DVAC/DPEND before 49, DAUS/DINCAP
' before PIMSP, and TOTA/DEDU before REDO. Every method catches exceptions and shows them in a
' message box instead of rethrowing, so a failing step keeps any writes made before the error.
' None of the functions sets a return value.
Imports LORVAVEX.ESPIRIT
Imports System.Math
Partial Public Class CLS_SYVILIA : Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO
#Region "Conceptos de QUALEDEX"
	''' <summary>
	''' Takes the first non-zero capture in the order Cap1, Cap2, Cap3; for Cap1 = 0, Cap2 = 150,
	''' Cap3 = 200 the Total becomes 150. When all three are zero the Total is left untouched, so it
	''' keeps whatever value it already held.
	''' </summary>
	Public Function d_65G_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
																	ByVal mPERIODO As CLS_PERIODO,
																	ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

		Try
			With mCONCEPTOS

				If .Item("65G").Cap1 <> 0 Then
					.Item("65G").Total = .Item("65G").Cap1

				ElseIf .Item("65G").Cap2 <> 0 Then
					.Item("65G").Total = .Item("65G").Cap2

				ElseIf .Item("65G").Cap3 <> 0 Then
					.Item("65G").Total = .Item("65G").Cap3

				End If

			End With
		Catch ex As Exception
			MessageBox.Show("d_65G_UNIFORMES_() : " & ex.Message)
		End Try

	End Function

	''' <summary>
	''' Same first-non-zero rule (Cap1, then Cap2, then Cap3) applied to concept 65H; all-zero
	''' captures leave Total unchanged.
	''' </summary>
	Public Function d_65H_POBLADO_APOYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
																	ByVal mPERIODO As CLS_PERIODO,
																	ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

		Try
			With mCONCEPTOS

				If .Item("65H").Cap1 <> 0 Then
					.Item("65H").Total = .Item("65H").Cap1

				ElseIf .Item("65H").Cap2 <> 0 Then
					.Item("65H").Total = .Item("65H").Cap2

				ElseIf .Item("65H").Cap3 <> 0 Then
					.Item("65H").Total = .Item("65H").Cap3

				End If

			End With
		Catch ex As Exception
			MessageBox.Show("d_65H_POBLADO_APOYO_() : " & ex.Message)
		End Try

	End Function

	''' <summary>
	''' Acts only when 65I is flagged as captured, and only Cap1 counts. A captured item with Cap1 =
	''' 0 is reset to 0, while an uncaptured item keeps its current Total.
	''' </summary>
	Public Function d_65I_CxC_HERRAMIENTAS_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
																						 ByVal mPERIODO As CLS_PERIODO,
																						 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
																						 ByVal mSALDOS As CLS_SALDOS_COLLECTION)

		Try

			With mCONCEPTOS
				If .Item("65I").Capturado Then

					If .Item("65I").Cap1 <> 0 Then
						.Item("65I").Total = .Item("65I").Cap1
					Else
						.Item("65I").Total = 0
					End If

				End If
			End With

		Catch ex As Exception
			MessageBox.Show("d_65I_CxC_HERRAMIENTAS_TRAB_ : " & ex.Message)
		End Try

	End Function

	''' <summary>
	''' Same captured-only, Cap1-only rule as 65I, applied to 65J; captured with a zero Cap1 resets
	''' Total to 0.
	''' </summary>
	Public Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
																	ByVal mPERIODO As CLS_PERIODO,
																	ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
																	ByVal mSALDOS As CLS_SALDOS_COLLECTION)

		Try

			With mCONCEPTOS
				If .Item("65J").Capturado Then

					If .Item("65J").Cap1 <> 0 Then
						.Item("65J").Total = .Item("65J").Cap1
					Else
						.Item("65J").Total = 0
					End If

				End If
			End With

		Catch ex As Exception
			MessageBox.Show("d_65J_CxC_TURIBONOS_ : " & ex.Message)
		End Try

	End Function

	''' <summary>
	''' First non-zero of Cap1, Cap2, Cap3 becomes the 66A Total; all zero leaves it as it was.
	''' </summary>
	Public Function d_66A_CURSO_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
																ByVal mPERIODO As CLS_PERIODO,
																ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

		Try
			With mCONCEPTOS

				If .Item("66A").Cap1 <> 0 Then
					.Item("66A").Total = .Item("66A").Cap1

				ElseIf .Item("66A").Cap2 <> 0 Then
					.Item("66A").Total = .Item("66A").Cap2

				ElseIf .Item("66A").Cap3 <> 0 Then
					.Item("66A").Total = .Item("66A").Cap3

				End If

			End With
		Catch ex As Exception
			MessageBox.Show("d_66A_CURSO_INGLES_() : " & ex.Message)
		End Try

	End Function

	''' <summary>
	''' First non-zero of Cap1, Cap2, Cap3 becomes the 66B Total; all zero leaves it as it was.
	''' </summary>
	Public Function d_66B_CURSO_FRANCES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
																ByVal mPERIODO As CLS_PERIODO,
																ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

		Try
			With mCONCEPTOS

				If .Item("66B").Cap1 <> 0 Then
					.Item("66B").Total = .Item("66B").Cap1

				ElseIf .Item("66B").Cap2 <> 0 Then
					.Item("66B").Total = .Item("66B").Cap2

				ElseIf .Item("66B").Cap3 <> 0 Then
					.Item("66B").Total = .Item("66B").Cap3

				End If

			End With
		Catch ex As Exception
			MessageBox.Show("d_66B_CURSO_FRANCES_() : " & ex.Message)
		End Try

	End Function

	''' <summary>
	''' First non-zero of Cap1, Cap2, Cap3 becomes the 66C Total; all zero leaves it as it was.
	''' </summary>
	Public Function d_66C_DESC_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
																ByVal mPERIODO As CLS_PERIODO,
																ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

		Try
			With mCONCEPTOS

				If .Item("66C").Cap1 <> 0 Then
					.Item("66C").Total = .Item("66C").Cap1

				ElseIf .Item("66C").Cap2 <> 0 Then
					.Item("66C").Total = .Item("66C").Cap2

				ElseIf .Item("66C").Cap3 <> 0 Then
					.Item("66C").Total = .Item("66C").Cap3

				End If

			End With
		Catch ex As Exception
			MessageBox.Show("d_66C_DESC_CALZADO_() : " & ex.Message)
		End Try

	End Function

	''' <summary>
	''' First non-zero of Cap1, Cap2, Cap3 becomes the 67 Total. The extra saldos argument takes no
	''' part in the result.
	''' </summary>
	Public Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
																ByVal mPERIODO As CLS_PERIODO,
																ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
																ByVal mSALDOS As CLS_SALDOS_COLLECTION)

		Try
			With mCONCEPTOS

				If .Item("67").Cap1 <> 0 Then
					.Item("67").Total = .Item("67").Cap1

				ElseIf .Item("67").Cap2 <> 0 Then
					.Item("67").Total = .Item("67").Cap2

				ElseIf .Item("67").Cap3 <> 0 Then
					.Item("67").Total = .Item("67").Cap3

				End If

			End With
		Catch ex As Exception
			MessageBox.Show("d_67_AJUSTE_SUELDO_NETO_() : " & ex.Message)
		End Try

	End Function


	''' <summary>
	''' First non-zero of Cap1, Cap2, Cap3 becomes the 68 Total; all zero leaves it as it was.
	''' </summary>
	Public Function d_68_DESC_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
																ByVal mPERIODO As CLS_PERIODO,
																ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

		Try
			With mCONCEPTOS

				If .Item("68").Cap1 <> 0 Then
					.Item("68").Total = .Item("68").Cap1

				ElseIf .Item("68").Cap2 <> 0 Then
					.Item("68").Total = .Item("68").Cap2

				ElseIf .Item("68").Cap3 <> 0 Then
					.Item("68").Total = .Item("68").Cap3

				End If

			End With
		Catch ex As Exception
			MessageBox.Show("d_68_DESC_VENTAS_() : " & ex.Message)
		End Try

	End Function

	''' <summary>
	''' First non-zero of Cap1, Cap2, Cap3 becomes the 69 Total; all zero leaves it as it was.
	''' </summary>
	Public Function d_69_OTROS_DESCUENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
																ByVal mPERIODO As CLS_PERIODO,
																ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

		Try
			With mCONCEPTOS

				If .Item("69").Cap1 <> 0 Then
					.Item("69").Total = .Item("69").Cap1

				ElseIf .Item("69").Cap2 <> 0 Then
					.Item("69").Total = .Item("69").Cap2

				ElseIf .Item("69").Cap3 <> 0 Then
					.Item("69").Total = .Item("69").Cap3

				End If

			End With
		Catch ex As Exception
			MessageBox.Show("d_69_OTROS_DESCUENTOS_() : " & ex.Message)
		End Try

	End Function


	''' <summary>
	''' Only a captured 79 is recalculated, and an uncaptured one keeps its Total.
	''' </summary>
	Public Function d_79_HorasNoLaboradas(ByVal mTRABAJADOR As CLS_TRABAJADORc,
																	ByVal mPERIODO As CLS_PERIODO,
																	ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
																	ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
																	ByVal mSALDOS As CLS_SALDOS_COLLECTION,
																	ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

		Try

			With mCONCEPTOS.Item("79")
				If .Capturado Then
					' Cap1 is read as hours and priced at one eighth of the daily wage: with
					' SueldoDiario 400 and Cap1 3, Total = 50 × 3 = 150. Cap1 takes priority, Cap2
					' is used as a ready amount, and zero in both gives 0.
					If .Cap1 <> 0 Then
						.Total = (mTRABAJADOR.SueldoDiario / 8) * .Cap1
					ElseIf .Cap2 <> 0 Then
						.Total = .Cap2
					Else
						.Total = 0
					End If
				End If
			End With

		Catch ex As Exception
			MessageBox.Show("d_79_HorasNoLaboradas() : " & ex.Message)
		End Try

	End Function


	Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
														ByVal mPERIODO As CLS_PERIODO,
														ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

		Try

			With mCONCEPTOS
				' Rounding applies only to workers whose trimmed pay type is "EFECTIVO" in any
				' letter case; for every other pay type TOTA, REDO and DEDU are left as they are.
				If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then

					' Math.Round with no mode rounds a midpoint to the even whole number, so
					' 1234.5 becomes 1234 while 1235.5 becomes 1236.
					Dim wTOTA As Double = System.Math.Round(.Item("TOTA").Total, 0)
					Dim wREDO As Double
					Dim wREDO_DECI As Double

					' REDO is the original minus the rounded total, so it is positive when TOTA
					' was rounded down and negative when it was rounded up: 1234.40 gives 0.40,
					' and 1234.56 gives -0.44.
					wREDO = .Item("TOTA").Total - wTOTA
					' Rounding to two decimals removes the binary floating-point residue that the
					' subtraction leaves behind.
					wREDO_DECI = System.Math.Round(wREDO, 2)
					.Item("REDO").Total = wREDO_DECI
					.Item("TOTA").Total = wTOTA

					' The adjustment is added to DEDU so that deductions carry the amount taken
					' off TOTA. A second run finds TOTA already whole, so REDO becomes 0 and DEDU
					' is not changed again.
					.Item("DEDU").Total += .Item("REDO").Total

				End If

			End With

		Catch ex As Exception
			MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
		End Try

	End Function
#End Region

#Region "Conceptos Patronales"

	''' <summary>
	''' The exempt cap is the minimum wage times the days counted for social welfare, truncated to
	''' whole units. With a minimum of 200 and 15 days the cap is 3000; a 49 total of 3500 then
	''' splits into 3000 exempt and 500 taxable.
	''' </summary>
	Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
																		ByVal mPERIODO As CLS_PERIODO,
																		ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

		Try

			With mTRABAJADOR
				With mPERIODO
					With mCONCEPTOS

						Dim wEXENTO As Double
						Dim wTOPE_EXENTO As Double
						Dim wDIAS_PREV_SOCI As Integer

						' Assigned to an Integer, so a fractional sum of day totals is rounded to
						' a whole number of days before it is multiplied.
						wDIAS_PREV_SOCI = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total

						wTOPE_EXENTO = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * wDIAS_PREV_SOCI
						' Decimal.Truncate drops the fraction toward zero, so 3000.75 becomes
						' 3000.
						wTOPE_EXENTO = System.Decimal.Truncate(wTOPE_EXENTO)


						Dim wCONCAPTURADO
						' Each configured concept key adds its Total onto 49 without 49 being
						' reset first, so the result includes whatever 49 held on entry.
						For Each wCONCAPTURADO In gPARAMS02.ConceptosPrevisionSocial
							.Item("49").Total += .Item(wCONCAPTURADO).Total
						Next

						' Exempt is the smaller of the welfare total and the cap; a total equal to
						' the cap is fully exempt.
						wEXENTO = IIf(mCONCEPTOS.Item("49").Total <= wTOPE_EXENTO, mCONCEPTOS.Item("49").Total, wTOPE_EXENTO)

						mCONCEPTOS.Item("EX49").Total = wEXENTO
						' EXEN and PGR1 are accumulators shared with other concepts, so only this
						' concept's exempt and taxable parts are added to them.
						mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX49").Total
						mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("49").Total - mCONCEPTOS.Item("EX49").Total

						mCONCEPTOS.Item("49").Exento = wEXENTO
						mCONCEPTOS.Item("49").Gravado = mCONCEPTOS.Item("49").Total - mCONCEPTOS.Item("49").Exento
					End With
				End With
			End With

		Catch ex As Exception
			MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
		End Try

	End Function

	''' <summary>
	''' A captured DVAC takes Cap1 only when it is non-zero; a captured zero leaves the Total
	''' untouched. When DVAC is not captured, the worker's vacation days are used only if they are
	''' positive.
	''' </summary>
	Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
	ByVal mPERIODO As CLS_PERIODO,
	ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
	ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
	ByVal mSALDOS As CLS_SALDOS_COLLECTION,
	ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

		Try

			Dim wDiasVacaciones As Integer
			With mTRABAJADOR
				With mCONCEPTOS
					If .Item("DVAC").Capturado Then
						If .Item("DVAC").Cap1 <> 0 Then
							.Item("DVAC").Total = .Item("DVAC").Cap1
						End If
					Else
						wDiasVacaciones = mTRABAJADOR.DiasVacaciones
						If wDiasVacaciones > 0 Then
							.Item("DVAC").Total = wDiasVacaciones

						End If
					End If
				End With
			End With

		Catch ex As Exception
			MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
		End Try

	End Function

	''' <summary>
	''' A captured DPXP copies Cap1 as it is, including zero. Otherwise it counts the worker's
	''' absence rows of type PP in the chosen date window.
	''' </summary>
	Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
																		  ByVal mPERIODO As CLS_PERIODO,
																		  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

		Try
			Dim wFILTRO As String
			Dim wFECHA_INICIAL As Date
			Dim wFECHA_FINAL As Date
			Dim wDIAS As Integer = 0

			With mTRABAJADOR
				With mCONCEPTOS
					With mPERIODO

						If mCONCEPTOS.Item("DPXP").Capturado Then
							mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
						Else

							' Parameter value "A" selects the absence cut-off dates; any other
							' value uses the period's own start and end dates.
							If gPARAMS02.TipoCorteAusentismo = "A" Then
								wFECHA_INICIAL = .FechaCorteInicial
								wFECHA_FINAL = .FechaCorteFinal
							Else
								wFECHA_INICIAL = .FechaInicial
								wFECHA_FINAL = .FechaFinal
							End If

							' A last movement inside the window moves its start forward: for a
							' window from the 1st to the 15th and a movement on the 8th, only rows
							' from the 8th to the 15th are counted.
							If (mTRABAJADOR.FechaUltimoMov >= wFECHA_INICIAL And mTRABAJADOR.FechaUltimoMov <= wFECHA_FINAL) Then
								wFECHA_INICIAL = mTRABAJADOR.FechaUltimoMov
							End If

							wFILTRO = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(wFECHA_INICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(wFECHA_FINAL, "dd/MM/yyyy") & "') and (tipo ='PP')"
							' The day count is the number of matching rows.
							wDIAS = gdtAUSENTISMOSc.Select(wFILTRO).Length

							' Cap1 receives the count as well as Total, so later readers of Cap1
							' see the derived value.
							mCONCEPTOS.Item("DPXP").Cap1 = wDIAS
							mCONCEPTOS.Item("DPXP").Total = wDIAS
						End If
					End With

				End With
			End With

		Catch ex As Exception
			MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
		End Try
	End Function

#End Region

#Region "Resumen del Movimiento"

	Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc,
																	ByVal mPERIODO As CLS_PERIODO,
																	ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
																	ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
																	ByVal mSALDOS As CLS_SALDOS_COLLECTION,
																	ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Dim wTRABAJADOR As CLS_TRABAJADORc
		Try

			wTRABAJADOR = mTRABAJADOR
			With mPERIODO
				With mCONCEPTOS
					' Priority order: a captured or non-zero Cap1 wins, then a captured concept 50
					' forces 15 days, and only otherwise are days derived from the worker's data.
					If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
						.Item("DVIG").Total = .Item("DVIG").Cap1


					ElseIf .Item("50").Capturado Then
						.Item("DVIG").Total = 15


					Else

						If gPARAMS02.PagoConfianza Then

							' Each branch of this nesting assigns the same expression, so
							' trust-type workers and month-end periods get the same result as
							' everyone else: worked days minus DVAC minus DPXP, for example 15 − 3
							' − 2 = 10.
							If (wTRABAJADOR.TipoTrabajador.Trim = "CA" Or wTRABAJADOR.TipoTrabajador.Trim = "CAA") And mPERIODO.IsMesFin Then
								If mPERIODO.Dias >= 15 And wTRABAJADOR.DiasTrabajados > 15 Then
									.Item("DVIG").Total = wTRABAJADOR.DiasTrabajados - .Item("DVAC").Total - .Item("DPXP").Total
								Else
									.Item("DVIG").Total = wTRABAJADOR.DiasTrabajados - .Item("DVAC").Total - .Item("DPXP").Total
								End If

							Else
								.Item("DVIG").Total = wTRABAJADOR.DiasTrabajados - .Item("DVAC").Total - .Item("DPXP").Total
							End If

						Else
							.Item("DVIG").Total = wTRABAJADOR.DiasTrabajados - .Item("DVAC").Total - .Item("DPXP").Total
						End If


					End If

					' Negative results, which appear when vacation and paternity days exceed
					' worked days, are clamped to 0.
					If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0

				End With
			End With

		Catch ex As Exception
			MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & wTRABAJADOR.Clave.Trim & "): " & ex.Message)
		End Try

	End Function

	Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
														  ByVal mPERIODO As CLS_PERIODO,
														  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
														  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
														  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
														  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

		Dim wTRABAJADOR As CLS_TRABAJADORc

		Try
			wTRABAJADOR = mTRABAJADOR
			With mCONCEPTOS
				' For a captured DAUS the Total is Cap1 plus the worker's own absence days, while
				' only the Cap1 part is taken off DVIG: Cap1 2 and 1 worker day give DAUS 3 and
				' DVIG reduced by 2. DVIG is not clamped again after the subtraction.
				If .Item("DAUS").Cap1 <> 0 Or .Item("DAUS").Capturado Then
					.Item("DAUS").Total = .Item("DAUS").Cap1 + wTRABAJADOR.DiasAusentismo
					.Item("DVIG").Total -= .Item("DAUS").Cap1
				Else
					.Item("DAUS").Total = wTRABAJADOR.DiasAusentismo
				End If

			End With

		Catch ex As Exception
			MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
		End Try

	End Function



	Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc,
																	ByVal mPERIODO As CLS_PERIODO,
																	ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
																	ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
																	ByVal mSALDOS As CLS_SALDOS_COLLECTION,
																	ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

		Try

			' Copies the worker's rest days directly, with no capture override.
			mCONCEPTOS.Item("DDESC").Total = mTRABAJADOR.DiasDescanso

		Catch ex As Exception
			MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
		End Try

	End Function

	Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
															  ByVal mPERIODO As CLS_PERIODO,
															  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
															  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
															  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
															  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

		Try
			With mCONCEPTOS
				' A captured DINCAP uses Cap1 alone, not added to the worker's figure, and
				' subtracts it from DVIG. The uncaptured path takes the worker's incapacity days
				' and leaves DVIG unchanged.
				If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado Then
					.Item("DINCAP").Total = .Item("DINCAP").Cap1
					.Item("DVIG").Total -= .Item("DINCAP").Cap1
				Else
					.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
				End If

			End With

		Catch ex As Exception
			MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
		End Try

	End Function

#End Region

#Region "Imss Provisionado"

	Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
																			ByVal mPERIODO As CLS_PERIODO,
																			ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim wSMDf As Double
			Dim wSMG, wTOPE_SMG As Double

			Dim wPORCIMSS() As DataRow
			Dim wPORCIMSS0 As DataRow

			Dim wPORCIMSS_CFP As Double
			Dim wPORCIMSS_CPP As Double
			Dim wPORCIMSS_PDP As Double
			Dim wPORCIMSS_CRPP As Double
			Dim wPORCIMSS_IVP As Double
			Dim wGUARD As Double
			Dim wIVST As Double
			Dim wRETIRO As Double
			Dim wCVP As Double
			Dim wAPINF As Double
			Dim wAUSEN As Integer
			Dim wINCAP As Integer
			Dim wPORC_RIESGO_TRABAJO() As DataRow
			Dim wPORC_RIESGO_TRABAJO1 As DataRow
			Dim wPORC_RIESGO As Double

			Dim wCFP As Double
			Dim wCPP As Double
			Dim wPDP As Double
			Dim wCRPP As Double
			Dim wRT As Double
			Dim wIVP As Double
			Dim wCVP1 As Double

			With mPERIODO
				'Salario Minimo 
				wSMDf = gPARAMS02.SalarioMinimoDf
				' Caps derived from the minimum wage: 25 times it is the ceiling for the IVP and
				' CVP bases, and 3 times it is the threshold above which CPP applies.
				wSMG = wSMDf * 25
				wTOPE_SMG = wSMDf * 3

				'Porcentajes del IMSS
				wPORCIMSS = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
				' Rows are sorted by FECHA descending, so the first one is the latest rate set
				' dated on or before now. With no row, every rate stays 0 and the whole provision
				' comes out as 0. Only retiro, cvp and APINF are guarded against nulls.
				If wPORCIMSS.Length > 0 Then
					wPORCIMSS0 = wPORCIMSS(0)
					wPORCIMSS_CFP = wPORCIMSS0("cfp")
					wPORCIMSS_CPP = wPORCIMSS0("cpp")
					wPORCIMSS_PDP = wPORCIMSS0("pdp")
					wPORCIMSS_CRPP = wPORCIMSS0("crpp")
					wPORCIMSS_IVP = wPORCIMSS0("ivp")
					wGUARD = wPORCIMSS0("guard")
					wIVST = wPORCIMSS0("ivst")
					wRETIRO = IIf(Not IsDBNull(wPORCIMSS0("retiro")), wPORCIMSS0("retiro"), 0)
					wCVP = IIf(Not IsDBNull(wPORCIMSS0("cvp")), wPORCIMSS0("cvp"), 0)
					wAPINF = IIf(Not IsDBNull(wPORCIMSS0("APINF")), wPORCIMSS0("APINF"), 0)

				End If


				' Assigned to Integer variables, so fractional day totals are rounded to whole
				' days.
				wAUSEN = mCONCEPTOS.Item("DAUS").Total
				wINCAP = mCONCEPTOS.Item("DINCAP").Total

				'Porcentaje por Riesgo de Trabajo 
				wPORC_RIESGO_TRABAJO = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
				' The risk rate is read from the first employer-register row matching the worker's
				' key, and defaults to 0 when there is none.
				If wPORC_RIESGO_TRABAJO.Length > 0 Then
					wPORC_RIESGO_TRABAJO1 = wPORC_RIESGO_TRABAJO(0)
					wPORC_RIESGO = wPORC_RIESGO_TRABAJO1("RIESGO_TRABAJO")
				Else
					wPORC_RIESGO = 0
				End If

				'Calculos

				wCFP = wSMDf * (.Dias - wINCAP) * (wPORCIMSS_CFP / 100)


				' CPP applies only to the part of the integrated wage above 3 minimum wages: with
				' a minimum of 200, a wage of 800, 15 days and a rate of 1.1, the charge is (800 −
				' 600) × 15 × 0.011 = 33.
				If mTRABAJADOR.SueldoIntegrado > wTOPE_SMG Then
					wCPP = (mTRABAJADOR.SueldoIntegrado - wTOPE_SMG) * (.Dias - wINCAP) * (wPORCIMSS_CPP / 100)
				Else
					wCPP = 0
				End If

				wPDP = mTRABAJADOR.SueldoIntegrado * (.Dias - wINCAP) * (wPORCIMSS_PDP / 100)
				wCRPP = mTRABAJADOR.SueldoIntegrado * (.Dias - wINCAP) * (wPORCIMSS_CRPP / 100)

				' From here on, the day base also subtracts absence days, unlike the CFP, CPP, PDP
				' and CRPP terms above, which subtract only incapacity.
				wRT = mTRABAJADOR.SueldoIntegrado * (.Dias - (wINCAP + wAUSEN)) * ((wPORC_RIESGO / 100))

				' At or above 25 minimum wages, the base becomes the minimum wage times the ivst
				' factor instead of the worker's wage, so the charge stops growing with salary.
				' CVP below uses the same rule.
				If mTRABAJADOR.SueldoIntegrado >= wSMG Then
					wIVP = (wSMDf * wIVST) * (.Dias - (wINCAP + wAUSEN)) * (wPORCIMSS_IVP / 100)
				Else
					wIVP = (mTRABAJADOR.SueldoIntegrado * (.Dias - (wINCAP + wAUSEN)) * (wPORCIMSS_IVP / 100))
				End If

				' wGUARD is overwritten, changing it from a percentage rate into an amount.
				wGUARD = mTRABAJADOR.SueldoIntegrado * (.Dias - (wINCAP + wAUSEN)) * (wGUARD / 100)

				If mTRABAJADOR.SueldoIntegrado >= wSMG Then
					wCVP1 = (wSMDf * wIVST) * (.Dias - (wINCAP + wAUSEN)) * (wCVP / 100)
				Else
					wCVP1 = mTRABAJADOR.SueldoIntegrado * (.Dias - (wINCAP + wAUSEN)) * (wCVP / 100)
				End If

				' IVP and CVP are also stored separately as PROIV and PROCV, besides being
				' included in the PIMSP sum of eight components.
				mCONCEPTOS.Item("PROIV").Total = wIVP
				mCONCEPTOS.Item("PROCV").Total = wCVP1

				mCONCEPTOS.Item("PIMSP").Total = wCFP + wCPP + wPDP + wCRPP + wRT + wIVP + wGUARD + wCVP1

			End With

		Catch ex As Exception
			MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
		End Try
	End Function

#End Region

End Class
