' Computes individual payroll concepts for one worker and one period: punctuality and attendance
' premiums, savings-fund contributions and interest, fund liquidations, pantry vouchers, net
' adjustments and the table-based tax deduction. Each method reads day counts and earnings totals
' from the shared concepts collection and writes Total, Exento and Gravado of its own concept.
' Each method shows any exception in a message box rather than rethrowing it. A captured concept
' takes its manually entered Cap values instead of the formula. Several methods share
' accumulators: 42 and 45 add their taxable excess to PSGR, 42 and 42A assign EX42, and 44 assigns
' EX44 which 44A then adds to, so day and earnings concepts must be totaled first, 44 must precede
' 44A, and PSGR must be finalized after 42 and 45.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL


Partial Public Class CLS_SYTETIX
	Implements I_FORMULARIO

	''' <summary>
	''' Punctuality premium 40A. A captured amount is used as is; otherwise workers in Trab_p_punt
	''' are skipped, and only CategoriaFactor "S" workers whose position key is in the fixed list
	''' get PremioPuntualidadSc prorated by worked days over period days. Example: premium 600, a
	''' 15-day period and 12 worked days give 600 / 15 * 12 = 480.
	''' </summary>
	Public Function p_40A_PREMIO_PUNTUALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mTRABAJADOR
				With mPERIODO
					With mCONCEPTOS
						Dim DiasIncapacidad As Double
						Dim DiasLaborados As Double
						Dim SD As Double

						' Incapacity here counts only DAUS, DIPE and DIASS; worked days add DVIG,
						' DICG, vacation and pending days and subtract those incapacity days.
						DiasIncapacidad = .Item("DAUS").Total + .Item("DIPE").Total + .Item("DIASS").Total
						DiasLaborados = .Item("DVIG").Total + .Item("DICG").Total + .Item("DVAC").Total + .Item("DPEND").Total - DiasIncapacidad
						SD = mTRABAJADOR.SueldoDiario * DiasIncapacidad

						Dim sueldo As Double

						sueldo = .Item("01").Total + .Item("05").Total + .Item("06B").Total

						If .Item("40A").Capturado Then
							.Item("40A").Total = .Item("40A").Cap1
						Else
							' Wrapping the key in commas makes it match only a whole entry of the
							' comma-delimited list; any nonzero InStr position counts as True.
							' Exiting here skips the Exento and Gravado lines, so 40A keeps
							' whatever it held.
							If InStr(gPARAMS02.Trab_p_punt, "," + mTRABAJADOR.Clave.Trim + ",") Then
								Exit Function
							End If
							' When the category or position does not match, Total is not assigned
							' here and keeps its prior value.
							If mTRABAJADOR.CategoriaFactor = "S" And InStr(",0319F,0204A,0204D,0202,0203,0204C,1103,1104,0319B,0319C,0204B,", "," + mTRABAJADOR.ClavePuesto.Trim + ",") > 0 Then
								.Item("40A").Total = gPARAMS02.PremioPuntualidadSc / mPERIODO.Dias * DiasLaborados
							End If
							' Any DAUS or DIASS day cancels the premium outright, even one just
							' computed; DIPE days only reduce it through the proration.
							If .Item("DAUS").Total + .Item("DIASS").Total > 0 Then
								.Item("40A").Total = 0
							End If
						End If
						.Item("40A").Exento = 0 'si se deja exento la gratificacion supera el max exento y apunta a 90 la aguinaldo
						.Item("40A").Gravado = .Item("40A").Total - .Item("40A").Exento
					End With
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("p_40A_PREMIO_PUNTUALIDAD_: " & ex.Message)
		End Try
	End Function


	''' <summary>
	''' Attendance premium 41 for CategoriaFactor "C" workers. A captured amount wins; otherwise
	''' workers in Trab_p_asis are skipped, and the premium needs SUNE above zero, a payroll type
	''' other than 4 or 5, and a daily salary above SalarioMinimoDf.
	''' </summary>
	Public Function p_41_PREMIO_ASISTENCIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mTRABAJADOR
				With mCONCEPTOS

					Dim DiasIncapacidad As Double
					Dim SD As Double

					' This incapacity set is wider than in 40A, adding DIAST, DINCAP and DIASM.
					DiasIncapacidad = .Item("DAUS").Total + .Item("DIPE").Total + .Item("DIAST").Total + _
														.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIASS").Total
					SD = mTRABAJADOR.SueldoDiario * DiasIncapacidad

					Dim sueldo As Double
					Dim total_percepciones As Double

					sueldo = .Item("01").Total + .Item("05").Total + .Item("20").Total + .Item("06B").Total
					' Example: 01 + 05 + 20 + 06B = 3000, SueldoDiario 200 and 2 incapacity days
					' give 3000 - 400 = 2600 as the base for the percentage.
					total_percepciones = sueldo - SD

					If .Item("41").Capturado Then
						.Item("41").Total = .Item("41").Cap1
					Else
						If InStr(gPARAMS02.Trab_p_asis, "," + mTRABAJADOR.Clave.Trim + ",") Then
							Exit Function
						End If
						If .Item("SUNE").Total > 0 Then ' SI Gana Algo de sueldo, el tercer cap.
							If mTRABAJADOR.ClaveTipoNomina.Trim <> "4" And mTRABAJADOR.ClaveTipoNomina.Trim <> "5" Then
								If mTRABAJADOR.SueldoDiario > gPARAMS02.SalarioMinimoDf Then
									Dim Monto_Uma_smdf As Double
									Monto_Uma_smdf = IIf(.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

									If mTRABAJADOR.CategoriaFactor = "C" Then
										' The fixed amount takes precedence; the percentage
										' applies only when the fixed amount is zero, and with
										' both zero Total is left untouched.
										If gPARAMS02.PremioAsistenciaCc <> 0 Then
											.Item("41").Total = gPARAMS02.PremioAsistenciaCc
										ElseIf gPARAMS02.PremioAsistenciaCp <> 0 Then
											.Item("41").Total = total_percepciones * gPARAMS02.PremioAsistenciaCp
										End If
									End If
								End If
							End If
						End If
					End If
					.Item("41").Exento = 0 'si se deja exento la gratificacion supera el max exento y apunta a 90 la aguinaldo
					.Item("41").Gravado = .Item("41").Total - .Item("41").Exento
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("p_41_PREMIO_ASISTENCIA_() : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Attendance premium 41A for category "S" workers in the same position list as 40A, using the
	''' 41 exclusion list and prorating PremioAsistenciaSc by worked days; unlike 40A, DAUS or DIASS
	''' days do not cancel it.
	''' </summary>
	Public Function p_41A_PREMIO_ASISTENCIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mTRABAJADOR
				With mPERIODO
					With mCONCEPTOS
						Dim DiasIncapacidad As Double
						Dim DiasLaborados As Double
						Dim SD As Double

						DiasIncapacidad = .Item("DAUS").Total + .Item("DIPE").Total + .Item("DIASS").Total
						DiasLaborados = .Item("DVIG").Total + .Item("DICG").Total + .Item("DVAC").Total + .Item("DPEND").Total - DiasIncapacidad
						SD = mTRABAJADOR.SueldoDiario * DiasIncapacidad

						Dim sueldo As Double

						sueldo = .Item("01").Total + .Item("05").Total + .Item("06B").Total

						If .Item("41A").Capturado Then
							.Item("41A").Total = .Item("41A").Cap1
						Else
							If InStr(gPARAMS02.Trab_p_asis, "," + mTRABAJADOR.Clave.Trim + ",") Then
								Exit Function
							End If
							If mTRABAJADOR.CategoriaFactor = "S" And InStr(",0319F,0204A,0204D,0202,0203,0204C,1103,1104,0319B,0319C,0204B,", "," + mTRABAJADOR.ClavePuesto.Trim + ",") > 0 Then
								.Item("41A").Total = gPARAMS02.PremioAsistenciaSc / mPERIODO.Dias * DiasLaborados
							End If
						End If
						.Item("41A").Exento = 0 'si se deja exento la gratificacion supera el max exento y apunta a 90 la aguinaldo
						.Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
					End With
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("p_41A_PREMIO_ASISTENCIA_: " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Savings-fund contribution 42. The contribution is capped by ExentoFA_AptoGravar, a ceiling
	''' prorated by worked days, and its exempt part by ExentoFA, the exempt room left after what
	''' EX42 has accumulated in the annual collection; the excess over the exempt part is added to
	''' PSGR.
	''' </summary>
	Public Function p_42_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
													ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
		Try
			With mPERIODO
				With mTRABAJADOR
					With mANUALES
						With mCONCEPTOS


							'calculo el total gravado el porcentaje del fondo si me captura el exento
							If .Item("42").Capturado Then
								.Item("42").Total = .Item("42").Cap1
								.Item("42").Exento = .Item("42").Cap3
								.Item("42").Gravado = .Item("42").Total - .Item("42").Exento
							End If

							Dim SM As Double
							' AplicaUma "SI" selects the UMA daily value for SM and the Exento_UMA
							' flag selects it for SMEX; otherwise both use SalarioMinimoDf. IIf
							' evaluates both branches before choosing.
							SM = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

							Dim SMEX As Double 'salario minimo exento
							SMEX = IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

							Dim DiasPeriodo As Double = mPERIODO.Dias

							Dim DiasIncapacidad As Double = .Item("DAUS").Total + .Item("DIPE").Total + .Item("DIAST").Total + _
																													.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIASS").Total
							Dim DiasLaborados As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DICG").Total
							DiasLaborados = DiasLaborados - DiasIncapacidad
							Dim Total_Dias As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DICG").Total


							Dim ExentoFA_AptoGravar As Double
							' SM * 30 * 10 * 0.13 equals SM * 39; dividing by 30 and multiplying
							' by worked days prorates it. Example: SM 100 and 12 worked days give
							' 3900 / 30 * 12 = 1560.
							ExentoFA_AptoGravar = SM * 30 * 10 * 0.13 'se usa media para anual
							ExentoFA_AptoGravar = (ExentoFA_AptoGravar / 30) * DiasLaborados
							'calculo el exento de fondo de ahorro
							Dim ExentoFA As Double
							ExentoFA = SMEX * 30 * 10 * 0.13
							' Example: SMEX 100 gives 3900; with 3000 already accumulated in EX42
							' the remaining room is 900, floored at 0 once the accumulation
							' reaches the cap.
							ExentoFA = ExentoFA - mANUALES.Item("EX42").AcumuladoMensual
							ExentoFA = IIf(ExentoFA <= 0, 0, ExentoFA)

							Dim Porcentaje As Double

							Dim SueldoDiario As Double

							SueldoDiario = mTRABAJADOR.SueldoDiario * DiasIncapacidad

							Dim bmes_proporcional As Double
							If .Item("42").Capturado Then
								bmes_proporcional = .Item("42").Cap1
								If bmes_proporcional > ExentoFA Then
									.Item("42").Exento = ExentoFA
								Else
									.Item("42").Exento = bmes_proporcional
								End If
							Else

								' The department and position exclusion lists stop before 42, EX42
								' and PSGR are written.
								If InStr(gPARAMS02.NoPagaFondoDepto, "," + mTRABAJADOR.ClaveDepartamento.Trim + ",") Then
									Exit Function
								End If
								If InStr(gPARAMS02.NoPagaFondoPuesto, "," + mTRABAJADOR.ClavePuesto.Trim + ",") Then
									Exit Function
								End If
								' Only the first character of TipoTrabajador picks the rate: "S"
								' uses FondoAhorroSp, anything else FondoAhorroCp.
								If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
									Porcentaje = gPARAMS02.FondoAhorroSp
								Else
									Porcentaje = gPARAMS02.FondoAhorroCp
								End If
								' Base is 01 + 14 + 20 + 06B less pay for incapacity days (daily
								' salary times incapacity days), times the rate; 05 is then added
								' at the same rate whenever it is not negative.
								bmes_proporcional = (.Item("01").Total + .Item("14").Total + .Item("20").Total + .Item("06B").Total - SueldoDiario) * Porcentaje

								If .Item("05").Total >= 0 Then
									Dim Calculo_PTU As Double = .Item("05").Total * Porcentaje
									bmes_proporcional += Calculo_PTU
								End If

								' Example: base 5000 at 0.13 gives 650, under a 1560 ceiling; with
								' 900 of exempt room Exento is 650 and nothing taxable reaches
								' PSGR.
								If bmes_proporcional > ExentoFA_AptoGravar Then bmes_proporcional = ExentoFA_AptoGravar
								If bmes_proporcional > ExentoFA Then
									.Item("42").Exento = ExentoFA
								Else
									.Item("42").Exento = bmes_proporcional
								End If

							End If


							.Item("42").Total = bmes_proporcional
							.Item("EX42").Total = .Item("42").Exento
							' PSGR is accumulated with += rather than assigned, so it must start
							' from its reset value before the concept methods run; the amount
							' added is the contribution minus its exempt part.
							.Item("PSGR").Total += .Item("42").Total - .Item("EX42").Total
						End With
					End With
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
		End Try

	End Function

	''' <summary>
	''' Fund interest 42A is fully exempt; a captured concept takes the first nonzero of Cap1, Cap2
	''' and Cap3, or 0. EX42 is assigned here, not added, so whichever of 42 and 42A runs later sets
	''' EX42.
	''' </summary>
	Public Function p_42A_INT_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				If .Item("42A").Capturado Then
					If .Item("42A").Cap1 <> 0 Then
						.Item("42A").Total = .Item("42A").Cap1
					ElseIf .Item("42A").Cap2 <> 0 Then
						.Item("42A").Total = .Item("42A").Cap2
					ElseIf .Item("42A").Cap3 <> 0 Then
						.Item("42A").Total = .Item("42A").Cap3
					Else
						.Item("42A").Total = 0
					End If
				End If
				.Item("EX42").Total = .Item("42A").Total
				.Item("42A").Exento = .Item("42A").Total
				.Item("42A").Gravado = 0

			End With
		Catch ex As Exception
			MessageBox.Show("p_42A_INT_FONDO_AHORRO_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Fund concept 43, fully taxable. It uses both premium exclusion lists plus the fund
	''' department and position lists, requires SUNE above zero, applies a fixed 0.13 to the same
	''' base as 42, and caps the result at half of SM * 39. Example: SM 100 gives a cap of 1950.
	''' </summary>
	Public Function p_43_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
													ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
		Try
			With mPERIODO
				With mTRABAJADOR
					With mCONCEPTOS

						Dim SM As Double

						SM = IIf(mCONCEPTOS.Item("43").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


						Dim SMEX As Double 'salario minimo exento

						SMEX = IIf(mCONCEPTOS.Item("43").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

						'calculo el exento de fondo de ahorro
						Dim ExentoFA As Double
						ExentoFA = SM * 30 * 10 * 0.13 'se usa media para anual
						ExentoFA = ExentoFA / 2
						Dim MaximoMensual As Double
						MaximoMensual = SMEX * 30 * 10 * 0.13
						MaximoMensual = IIf(MaximoMensual <= 0, 0, MaximoMensual)

						Dim DiasPeriodo As Double = mPERIODO.Dias

						Dim DiasIncapacidad As Double = .Item("DAUS").Total + .Item("DIPE").Total + .Item("DIAST").Total + _
												.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIASS").Total
						Dim DiasLaborados As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DICG").Total

						DiasLaborados = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DICG").Total


						Dim Porcentaje As Double
						Dim Monto As Double

						Dim SueldoDiario As Double

						SueldoDiario = mTRABAJADOR.SueldoDiario * DiasIncapacidad

						' When not captured and SUNE is not positive, the local Monto stays 0, so
						' Total becomes 0.
						If .Item("43").Capturado Then
							Monto = .Item("43").Cap1
						Else
							If InStr(gPARAMS02.Trab_p_punt, "," + mTRABAJADOR.Clave.Trim + ",") Then
								Exit Function
							End If
							If InStr(gPARAMS02.Trab_p_asis, "," + mTRABAJADOR.Clave.Trim + ",") Then
								Exit Function
							End If
							If InStr(gPARAMS02.NoPagaFondoDepto, "," + mTRABAJADOR.ClaveDepartamento.Trim + ",") Then
								Exit Function
							End If
							If InStr(gPARAMS02.NoPagaFondoPuesto, "," + mTRABAJADOR.ClavePuesto.Trim + ",") Then
								Exit Function
							End If
							If .Item("SUNE").Total > 0 Then
								If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
									Porcentaje = 0.13
								Else
									Porcentaje = 0.13
								End If

								Monto = (.Item("01").Total + .Item("14").Total + .Item("20").Total + .Item("06B").Total - SueldoDiario) * Porcentaje

								If .Item("05").Total >= 0 Then
									Dim Calculo_PTU As Double = .Item("05").Total * Porcentaje
									Monto += Calculo_PTU
								End If

								If Monto > ExentoFA Then
									Monto = ExentoFA
								End If
							End If
						End If

						.Item("43").Total = Monto

						.Item("43").Exento = 0
						.Item("43").Gravado = .Item("43").Total - .Item("43").Exento
					End With
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("p_43_FONDO_AHORRO_ : " & ex.Message)
		End Try

	End Function


	''' <summary>
	''' Worker fund liquidation 44, fully exempt. A captured concept takes the first nonzero Cap;
	''' otherwise the saldo of 54 is used when that saldo exists, else Total keeps its value. EX44
	''' is assigned here, so this must run before 44A adds to it.
	''' </summary>
	Public Overridable Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
																				 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			With mCONCEPTOS
				With .Item("44")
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
						If mSALDOS.Item("54") IsNot Nothing Then
							.Total = mSALDOS.Item("54").Saldo
						End If
					End If
					.Exento = .Total
					.Gravado = .Total - .Exento
					mCONCEPTOS.Item("EX44").Total = .Exento
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
		End Try

	End Function

	''' <summary>
	''' Company fund liquidation 44A, same logic as 44 but reading saldo 54A and adding its exempt
	''' amount to EX44.
	''' </summary>
	Public Overridable Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
																				 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			With mCONCEPTOS
				With .Item("44A")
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
						If mSALDOS.Item("54A") IsNot Nothing Then
							.Total = mSALDOS.Item("54A").Saldo
						End If
					End If
					.Exento = .Total
					.Gravado = .Total - .Exento
					mCONCEPTOS.Item("EX44").Total += .Exento
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
		End Try
	End Function


	''' <summary>
	''' Pantry vouchers 45. The amount is capped by SM per worked day, and its exempt part by the
	''' monthly room SMEX * 30 less what EX49 has accumulated in the annual collection; the taxable
	''' excess is added to PSGR.
	''' </summary>
	Public Overridable Function p_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
												ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
		' Declared outside the Try so the Catch handler can report the worker key.
		Dim mi_trabajador As CLS_TRABAJADORc

		Try
			mi_trabajador = mTRABAJADOR
			With mCONCEPTOSANUALES
				With mCONCEPTOS
					Dim Sabmonto As Double
					Dim Exento_mes As Double

					Dim DiasIncapacidad As Double = .Item("DAUS").Total + .Item("DIPE").Total + .Item("DIAST").Total + _
																							.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIASS").Total
					Dim DiasLaborados As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DICG").Total

					DiasLaborados = DiasLaborados - DiasIncapacidad
					Dim Total_Dias As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DICG").Total

					Dim SM As Double
					Dim SMEX As Double
					SM = IIf(.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
					SMEX = IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

					Dim ExentoMensualProporcional As Double
					ExentoMensualProporcional = SM * 30

					' SM * 30 / 30 reduces to SM times worked days. Example: SM 100 and 12 worked
					' days give 1200.
					ExentoMensualProporcional = (ExentoMensualProporcional / 30) * DiasLaborados


					Dim ExentoVA_AptoGravar As Double

					ExentoVA_AptoGravar = SMEX * 30
					' Example: SMEX 100 gives 3000; with 2500 in EX49 the room is 500, floored at
					' 0, then rounded by Redondea.
					ExentoVA_AptoGravar = ExentoVA_AptoGravar - mCONCEPTOSANUALES.Item("EX49").AcumuladoMensual

					ExentoVA_AptoGravar = IIf(ExentoVA_AptoGravar <= 0, 0, ExentoVA_AptoGravar)

					ExentoVA_AptoGravar = Redondea(ExentoVA_AptoGravar)

					If .Item("45").Capturado Then
						Sabmonto = .Item("45").Cap1
						If Sabmonto > ExentoVA_AptoGravar Then
							Exento_mes = ExentoVA_AptoGravar
						Else
							Exento_mes = Sabmonto
						End If
					Else
						Dim Factor As Double
						' First character "S" selects ValesDespensaSp, anything else
						' ValesDespensaCp, applied to the sum of the listed earning concepts.
						If Mid(mi_trabajador.TipoTrabajador.Trim, 1, 1) = "S" Then
							Factor = gPARAMS02.ValesDespensaSp
						Else
							Factor = gPARAMS02.ValesDespensaCp
						End If

						Sabmonto = (.Item("01").Total + .Item("06").Total + .Item("06C").Total + .Item("06A").Total + .Item("06B").Total + .Item("02B").Total + _
													.Item("02C").Total + .Item("02D").Total + .Item("05").Total + .Item("14").Total + .Item("20").Total) * Factor

						Sabmonto = Redondea(Sabmonto)

						' Example: earnings 10000 at factor 0.1 give 1000, under the 1200 cap;
						' with 500 of room Exento is 500 and 500 goes to PSGR.
						If Sabmonto > ExentoMensualProporcional Then Sabmonto = ExentoMensualProporcional

						If Sabmonto > ExentoVA_AptoGravar Then
							Exento_mes = ExentoVA_AptoGravar
						Else
							Exento_mes = Sabmonto
						End If

					End If

					' A zero or negative amount writes nothing, so 45, EX49 and PSGR keep their
					' prior values.
					If Sabmonto > 0 Then
						.Item("45").Total = Sabmonto
						.Item("EX49").Total = Exento_mes
						.Item("45").Exento = Exento_mes
						.Item("PSGR").Total += .Item("45").Total - .Item("45").Exento
					End If
				End With
			End With

		Catch ex As Exception
			MessageBox.Show("p_45_VALES_DESPENSA_ (" & mi_trabajador.Clave.Trim & "): " & ex.Message)
		End Try

	End Function

	''' <summary>
	''' Prior net adjustment 46 is fully taxable; a captured concept takes the first nonzero Cap,
	''' otherwise Total is left as it is.
	''' </summary>
	Public Overridable Function p_46_Ajuste_Neto_Ant(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				With .Item("46")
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
					End If
					.Exento = 0
					.Gravado = .Total
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("p_46_Ajuste_Neto_Ant : " & ex.Message)
		End Try

	End Function

	''' <summary>
	''' Net salary adjustment 50 survives only when captured with Cap1 or Cap2 nonzero and Cap3
	''' zero, totaling Cap1 + Cap2; any other case clears all three Caps and Total. Example: Cap1
	''' 100, Cap2 50, Cap3 0 give 150, while Cap3 of 1 gives 0.
	''' </summary>
	Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				If .Item("50").Capturado And (.Item("50").Cap1 <> 0 Or .Item("50").Cap2 <> 0) And .Item("50").Cap3 = 0 Then
					.Item("50").Total = .Item("50").Cap1 + .Item("50").Cap2
					.Item("50").Gravado = .Item("50").Total
					.Item("50").Exento = 0
				Else
					.Item("50").Cap1 = 0
					.Item("50").Cap2 = 0
					.Item("50").Cap3 = 0
					.Item("50").Total = 0
				End If
				.Item("50").Exento = 0
				.Item("50").Gravado = .Item("50").Total - .Item("50").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
		End Try

	End Function

	''' <summary>
	''' Finalizes PSGR: a captured value replaces the amount accumulated by 42 and 45, otherwise
	''' that accumulation stands and becomes fully taxable.
	''' </summary>
	Public Function p_PSGR_PrevisionSocialGravable(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				With .Item("PSGR")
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
					End If
					.Exento = 0
					.Gravado = .Total - .Exento
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("p_PSGR_PrevisionSocialGravable : " & ex.Message)
		End Try

	End Function

	''' <summary>
	''' Adjustment 890Z takes Cap1 only when captured; otherwise Total, Exento and Gravado are not
	''' touched.
	''' </summary>
	Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				If .Item("890Z").Capturado Then
					.Item("890Z").Total = .Item("890Z").Cap1
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
		End Try

	End Function

	''' <summary>
	''' Deduction adjustment 590Z, same rule as 890Z: Cap1 when captured, nothing written otherwise.
	''' </summary>
	Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				If .Item("590Z").Capturado Then
					.Item("590Z").Total = .Item("590Z").Cap1
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Tax comes from CalculaISRNominaSegunTabla; a negative 51A result is then moved to 82 as a
	''' positive amount. Example: 51A of -120 sets 82 to 120, while zero or positive leaves 82
	''' unchanged.
	''' </summary>
	Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

			If mCONCEPTOS.Item("51A").Total < 0 Then
				mCONCEPTOS.Item("82").Total = mCONCEPTOS.Item("51A").Total * -1
			End If
		Catch ex As Exception
			MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
		End Try
	End Function

End Class
