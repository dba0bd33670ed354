' Calculates the deduction concepts of a payroll calculation: each method reads a concept from
' mCONCEPTOS by key and writes its Total. Manual entries (Capturado, Cap1–Cap3) usually take
' precedence, and a few methods fall back to worker data, settings in gPARAMS02 and the shared
' tables gdtFALTAS, gdtINCAPACIDADES, gdtDESCUENTOsINFONAVIT and gdtDATOsEXTRAS. The order of
' calls matters: d_66 reads the Total of "56", d_59 reads PERC and the day concepts, and d_REDO
' rewrites TOTA and DEDU, so each must run after those values are computed. Each method catches
' its own exception and shows a message box, so values already written stay in place and later
' methods still run.
Imports LORVAVEX.ESPIRIT
Imports System.Math

Partial Public Class CLS_ELLAVO
	Implements I_FORMULARIO

	''' <summary>
	''' Produces no return value; the result is the Total of concept "56". Captured values win;
	''' otherwise, unless Tipo_mov_infonavit is 1, the Total is a rate times a day count, and the
	''' rate depends on TipoCredito 1–4.
	''' </summary>
	Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
										   ByVal mPERIODO As CLS_PERIODO, _
										   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
													  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
													  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
													  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Dim cp As CLS_CONCEPTO
		Dim Dias As Double
		Dim mPeriodo_ As CLS_PERIODO
		Dim mTrab_ As CLS_TRABAJADORc
		Dim SumaDias As Double
		Dim SalMin As Double
		Dim Dindv As Double
		Dim red As Double

		Try
			mPeriodo_ = mPERIODO
			mTrab_ = mTRABAJADOR
			Dias = DateTime.DaysInMonth(mPeriodo_.FechaInicial.Year, mPeriodo_.FechaInicial.Month)
			'************************************************
			cp = mCONCEPTOS.Item("56")
			' The first nonzero of Cap1, Cap2, Cap3 is used; if all are zero the Total is forced
			' to 0.
			If cp.Capturado Then
				If cp.Cap1 <> 0 Then
					cp.Total = cp.Cap1
				ElseIf cp.Cap2 <> 0 Then
					cp.Total = cp.Cap2
				ElseIf cp.Cap3 <> 0 Then
					cp.Total = cp.Cap3
				Else
					cp.Total = 0
				End If
			ElseIf mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
				'Si descuenta INFONAVIT valida, si descuento por cuota o veces salarios minimos
				If (mTRABAJADOR.TipoCredito = 1) Or (mTRABAJADOR.TipoCredito = 2) Or (mTRABAJADOR.TipoCredito = 3) Or (mTRABAJADOR.TipoCredito = 4) Then
					'Si se calcula proporcional
					If mTRABAJADOR.InfonavitProporcional Then
						'Dias del descuento
						SumaDias = mTRABAJADOR.DiasCalculoInfonavit
						'======================================================================================================
						'Obtener las faltas del Trabajador para poder restarlos de los dias a descontar infonavit
						'y las incapacidades
						'======================================================================================================
						Dim strCondicion As String
						' Each matching absence row of type F, O, P, R or S counts as one day,
						' from the credit start date to the period end. The dates are embedded as
						' dd/MM/yyyy literals in the DataTable.Select filter.
						strCondicion = "(cve146='" + mTrab_.Clave.Trim + "') and (fha194>='" & Format(mTrab_.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPeriodo_.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
						Dim rows() As DataRow
						rows = gdtFALTAS.Select(strCondicion)
						Dim CantRegistros As Integer = rows.Length

						'INCAPACIDADES....
						strCondicion = "(CLAVE_TRABAJADOR='" + mTrab_.Clave.Trim + "') and (FECHA>='" & Format(mTrab_.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPeriodo_.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
						rows = gdtINCAPACIDADES.Select(strCondicion)
						' Incapacity rows of type I, M or T are added to the same count. Example:
						' DiasCalculoInfonavit 15, two absences and one incapacity give SumaDias
						' 12.
						CantRegistros += rows.Length

						'----------------------------------------------------------------------------------
						SumaDias = SumaDias - CantRegistros
						' Clamped so the proportional branch never yields a negative day count or
						' a negative deduction.
						If SumaDias <= 0 Then SumaDias = 0

					Else	'Si se calcula a dias completos
						' Full-day mode adds the day concepts already computed for this period and
						' subtracts DAUS. Unlike the proportional branch, this difference is not
						' clamped at zero.
						SumaDias = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
						SumaDias = SumaDias - mCONCEPTOS.Item("DAUS").Total
					End If

					Dias = mTRABAJADOR.DiasTopeInfonavit
					'******************************************************************************************************
					'Verifica si el Descuento es por % salario
					'si es 1 o 4 el tipo credito es por % salario
					'******************************************************************************************************
					Dim Porc As Double
					Dim sumentrada As Double
					Dim drPorc() As DataRow

					' Types 1 and 4 deduct a percentage of SueldoIntegrado, and the percentage may
					' come from a band table.
					If (mTRABAJADOR.TipoCredito = 1) Or (mTRABAJADOR.TipoCredito = 4) Then
						'Verificar cuando es 20%, 25% y 30% infonavit
						If mTrab_.FechaOtorgamiento <= "30/1/1998" Then
							'***********************************************
							SalMin = GetSalarioMinimo_(mTrab_, mPeriodo_)
							' The band is chosen by how many minimum wages SueldoIntegrado
							' represents. Example: SueldoIntegrado 300 with SalMin 100 gives 3,
							' which selects the row where Rango_inferior < 3 and Rango_superior >=
							' 3.
							sumentrada = mTrab_.SueldoIntegrado / SalMin

							drPorc = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & sumentrada & " AND Rango_superior >= " & sumentrada)
							' If no band row matches, Porc stays at its default 0, so the
							' deduction for this period becomes 0.
							If drPorc.Length() > 0 Then
								' ValorCredito 20, 25 or 30 picks the column of that name in the
								' band row. Any other value is used directly as the percentage.
								If mTrab_.ValorCredito = 20 Then
									Porc = CDbl(drPorc(0).Item("20%"))
								ElseIf mTrab_.ValorCredito = 25 Then
									Porc = CDbl(drPorc(0).Item("25%"))
								ElseIf mTrab_.ValorCredito = 30 Then
									Porc = CDbl(drPorc(0).Item("30%"))
								Else
									Porc = mTRABAJADOR.ValorCredito
								End If
							End If
						Else
							' Credits with a later FechaOtorgamiento skip the band table and use
							' ValorCredito as the percentage.
							Porc = mTRABAJADOR.ValorCredito
						End If

						' Example: Porc 20, SueldoIntegrado 250 and SumaDias 15 give 20 × 3750 /
						' 100 = 750.
						cp.Total = Porc * (mTRABAJADOR.SueldoIntegrado * SumaDias) / 100

						SalMin = mTRABAJADOR.SueldoIntegrado
						red = (Porc / 100)
					ElseIf mTRABAJADOR.TipoCredito = 2 Then
						'Descuento por cuota...
						cp.Total = (mTRABAJADOR.ValorCredito / 30) * SumaDias
						' ValorCredito is treated as a monthly amount spread over a fixed 30 days,
						' whatever the month length. Example: 1500 / 30 × 14 = 700.
						SalMin = mTRABAJADOR.ValorCredito / 30
					ElseIf mTRABAJADOR.TipoCredito = 3 Then
						'Descuento por Veces Salario minimo D.F....
						Dindv = gPARAMS02.SalarioMinimoDf
						' Example: SalarioMinimoDf 100 and ValorCredito 25 give 2500 / 30 ≈ 83.33
						' per day, so 15 days give 1250.
						cp.Total = ((Dindv * mTRABAJADOR.ValorCredito) / 30) * SumaDias
						SalMin = (Dindv * mTRABAJADOR.ValorCredito) / 30
					End If
				End If
			Else
				' This line runs only when "56" is not captured and Tipo_mov_infonavit is 1. On
				' the other path, a TipoCredito outside 1–4 leaves the Total as it was.
				cp.Total = 0
			End If
		Catch ex As Exception
			' Exceptions such as a missing concept key are reported but not rethrown. The Total
			' keeps whatever was assigned before the failure.
			System.Windows.Forms.MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
		End Try

	End Function
	''' <summary>
	''' Takes the first nonzero of Cap1–Cap3 as the Total. When all three are zero the Total is left
	''' unchanged, unlike "56", which is reset to 0.
	''' </summary>
	Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
										   ByVal mPERIODO As CLS_PERIODO, _
										   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				If .Item("56A").Cap1 <> 0 Then
					.Item("56A").Total = .Item("56A").Cap1
				ElseIf .Item("56A").Cap2 <> 0 Then
					.Item("56A").Total = .Item("56A").Cap2
				ElseIf .Item("56A").Cap3 <> 0 Then
					.Item("56A").Total = .Item("56A").Cap3
				End If
			End With
		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
		End Try

	End Function
	''' <summary>
	''' Same first-nonzero rule as "56A"; the extra parameters are not read.
	''' </summary>
	Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
										   ByVal mPERIODO As CLS_PERIODO, _
										   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
													  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
													  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
													  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			With mCONCEPTOS
				If .Item("56C").Cap1 <> 0 Then
					.Item("56C").Total = .Item("56C").Cap1
				ElseIf .Item("56C").Cap2 <> 0 Then
					.Item("56C").Total = .Item("56C").Cap2
				ElseIf .Item("56C").Cap3 <> 0 Then
					.Item("56C").Total = .Item("56C").Cap3
				End If
			End With
		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
		End Try

	End Function
	''' <summary>
	''' A captured entry gives Cap1 or 0. Otherwise workers whose CategoriaFactor is "S" get the
	''' flat CuotaSindicalMonto when that setting is nonzero, and anyone else keeps the previous
	''' Total.
	''' </summary>
	Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
										   ByVal mPERIODO As CLS_PERIODO, _
										   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				If .Item("58").Capturado Then
					If .Item("58").Cap1 <> 0 Then
						.Item("58").Total = .Item("58").Cap1
					Else
						.Item("58").Total = 0
					End If
				ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 Then
					.Item("58").Total = gPARAMS02.CuotaSindicalMonto
				End If
			End With
		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
		End Try

	End Function
	''' <summary>
	''' Without a captured entry, InscripcionSindical is charged to category "S" workers only while
	''' the annual accumulated PERC in mANUALES is still zero.
	''' </summary>
	Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
										   ByVal mPERIODO As CLS_PERIODO, _
										   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
												   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS

				If .Item("58A").Capturado Then
					If .Item("58A").Cap1 <> 0 Then
						.Item("58A").Total = .Item("58A").Cap1
					Else
						.Item("58A").Total = 0
					End If
				ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" And mANUALES.Item("PERC").AcumuladoAnual = 0 Then
					.Item("58A").Total = gPARAMS02.InscripcionSindical
				End If
			End With
		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
		End Try

	End Function
	''' <summary>
	''' Reset first, so the Total is 0 unless the concept is captured, in which case Cap1 is taken
	''' even when it is zero.
	''' </summary>
	Public Function d_58B_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
										   ByVal mPERIODO As CLS_PERIODO, _
										   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				.Item("58B").Total = 0
				If .Item("58B").Capturado Then .Item("58B").Total = .Item("58B").Cap1
			End With
		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " & ex.Message)
		End Try

	End Function
	''' <summary>
	''' Computes the "59" deduction as a count of meals times gPARAMS02.Alimentos. Captured values
	''' short-circuit the automatic count, which is based on worked days minus rest days.
	''' </summary>
	Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
										   ByVal mPERIODO As CLS_PERIODO, _
										   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

		Dim InputsFaltas As Double
		Dim drr() As DataRow
		Dim usoComedor As String = ""

		Try
			Dim f As CLS_COLLECTION_CONCEPTOS
			Dim mTrab_ As CLS_TRABAJADORc
			Dim SalMin As Double
			Dim mPer As CLS_PERIODO

			f = mCONCEPTOS
			mTrab_ = mTRABAJADOR
			mPer = mPERIODO
			SalMin = gPARAMS02.SalarioMinimoDf
			'Inicializaciones
			f.Item("59").Total = 0

			' Cap1 is a direct amount and Cap2 is a number of meals. Example: Cap2 10 with
			' Alimentos 20 gives 200. Exit Function stops the automatic calculation from
			' overwriting the captured result.
			If f.Item("59").Capturado Then
				If f.Item("59").Cap1 <> 0 Then
					f.Item("59").Total = f.Item("59").Cap1
				ElseIf f.Item("59").Cap2 <> 0 Then
					f.Item("59").Total = f.Item("59").Cap2 * gPARAMS02.Alimentos
				Else
					f.Item("59").Total = 0
				End If
				Exit Function
			End If


		'**********************************************************************************

			Dim Dias As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
			' For quincenal ("Q") periods that end the month, "C" workers get 2 extra days removed
			' when PagoConfianza is on and the month has 28 days, or 1 extra day when it has 29.
			' The month is taken from FechaInicial.
			Dim AGREGA As Integer = 0
			If (Dias = 28 And Mid(mPer.Categoria, 1, 1) = "Q") And mPer.IsMesFin And _
				Mid(mTrab_.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
				AGREGA = 2
			End If

			If (Dias = 29 And Mid(mPer.Categoria, 1, 1) = "Q") And mPer.IsMesFin And _
				Mid(mTrab_.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
				AGREGA = 1
			End If
			' Only the first matching row is read; a DBNull value or no row leaves usoComedor
			' empty.
			drr = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTrab_.Clave.Trim & "'")
			If drr.Length > 0 Then
				usoComedor = IIf(Not IsDBNull(drr(0).Item("uso_comedor")), drr(0).Item("uso_comedor"), "")
			End If
			' The charge applies only when DescuentoComedor is enabled and PERC is positive. An
			' empty uso_comedor counts as using the service; only a value starting with "N" opts
			' out.
			If gPARAMS02.DescuentoComedor And f.Item("PERC").Total > 0 _
				And Mid(usoComedor.Trim.ToUpper, 1, 1) <> "N" Then

				' Meals are DVIG + DPEND + SEPD − DAUS, floored at 0, minus 1 rest day for weekly
				' periods or 2 + AGREGA for quincenal ones. Example: quincenal, 15 days, DAUS 1
				' and AGREGA 0 give 12 meals, which is 240 at Alimentos 20.
				InputsFaltas = f.Item("DVIG").Total + f.Item("DPEND").Total + f.Item("SEPD").Total
				InputsFaltas = InputsFaltas - f.Item("DAUS").Total
				InputsFaltas = IIf(InputsFaltas < 0, 0, InputsFaltas)
				If Mid(mPer.Categoria, 1, 1) = "S" Then	'Semanal
					InputsFaltas = InputsFaltas - 1
				End If
				If Mid(mPer.Categoria, 1, 1) = "Q" Then	'Quincenal
					InputsFaltas = InputsFaltas - (2 + AGREGA)
				End If
				' Cap3 records the computed meal count and may be negative after the rest days are
				' subtracted. The Total then falls to 0.
				f.Item("59").Cap3 = InputsFaltas
				''-----------------------------------------------------------------------------------------------------------------------------
				f.Item("59").Total = IIf(InputsFaltas > 0, gPARAMS02.Alimentos * InputsFaltas, 0)
			End If

		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
		End Try

	End Function
	''' <summary>
	''' Reset to 0, then set to Cap1 only when the concept is captured.
	''' </summary>
	Public Function d_60A_SEGVIDAMONT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
										   ByVal mPERIODO As CLS_PERIODO, _
										   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				.Item("60A").Total = 0
				If .Item("60A").Capturado Then
					If .Item("60A").Cap1 <> 0 Then
						.Item("60A").Total = .Item("60A").Cap1
					Else
						.Item("60A").Total = 0

					End If
				End If
			End With
		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("d_60A_SEGVIDAMONT_() : " & ex.Message)
		End Try

	End Function
	''' <summary>
	''' Computed whether or not the concept is captured: Cap1 days times SueldoDiario plus a fixed
	''' amount in Cap2. Example: 3 × 200 + 50 = 650.
	''' </summary>
	Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
										   ByVal mPERIODO As CLS_PERIODO, _
										   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim f As CLS_COLLECTION_CONCEPTOS
			Dim mTrab_ As CLS_TRABAJADORc
			mTrab_ = mTRABAJADOR
			f = mCONCEPTOS
			f.Item("61").Total = (mTrab_.SueldoDiario * f.Item("61").Cap1) + f.Item("61").Cap2
		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
		End Try

	End Function
	''' <summary>
	''' First nonzero of Cap1–Cap3; when all are zero the Total keeps its previous value.
	''' </summary>
	Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
										   ByVal mPERIODO As CLS_PERIODO, _
										   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				If .Item("65").Cap1 <> 0 Then
					.Item("65").Total = .Item("65").Cap1
				ElseIf .Item("65").Cap2 <> 0 Then
					.Item("65").Total = .Item("65").Cap2
				ElseIf .Item("65").Cap3 <> 0 Then
					.Item("65").Total = .Item("65").Cap3
				End If
			End With
		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Only captured entries set the Total, to Cap1 or 0; mSALDOS is not read.
	''' </summary>
	Public Function d_65A_Descuento_Tintoreria_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
												ByVal mPERIODO As CLS_PERIODO, _
												ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
												ByVal mSALDOS As CLS_SALDOS_COLLECTION)
		Try
			With mCONCEPTOS
				If .Item("65A").Capturado Then
					If .Item("65A").Cap1 <> 0 Then
						.Item("65A").Total = .Item("65A").Cap1
					Else
						.Item("65A").Total = 0
					End If
				End If
			End With
		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("d_65A_Descuento_Tintoreria_ :  : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Same formula as "61": Cap1 days at SueldoDiario plus Cap2, with no Capturado check.
	''' </summary>
	Public Function d_65B_Retroactivo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
										   ByVal mPERIODO As CLS_PERIODO, _
										   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				.Item("65B").Total = .Item("65B").Cap1 * mTRABAJADOR.SueldoDiario + .Item("65B").Cap2
			End With
		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Copies Cap1 into the Total unconditionally, so an uncaptured concept gets whatever Cap1
	''' holds.
	''' </summary>
	Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
										   ByVal mPERIODO As CLS_PERIODO, _
										   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				.Item("65C").Total = .Item("65C").Cap1
			End With
		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Same unconditional Cap1 copy as "65C".
	''' </summary>
	Public Function d_65E_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
										   ByVal mPERIODO As CLS_PERIODO, _
										   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				.Item("65E").Total = .Item("65E").Cap1
			End With
		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("d_65E_ReposicionTarjeta_ : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Depends on "56" having been computed first: without a nonzero "56" Total this deduction is
	''' 0.
	''' </summary>
	Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
										   ByVal mPERIODO As CLS_PERIODO, _
										   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
												   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim f As CLS_PERIODO
			Dim mConcepto As CLS_COLLECTION_CONCEPTOS
			Dim mTrab As CLS_COLLECTION_CONCEPTOS
			f = mPERIODO
			mConcepto = mCONCEPTOS
			mTrab = mANUALES
			' Captured entries use the first nonzero of Cap1–Cap3; the final Else assigns Cap1,
			' which is 0 at that point.
			If mConcepto.Item("56").Total <> 0 Then
				If mConcepto.Item("66").Capturado Then
					If mConcepto.Item("66").Cap1 <> 0 Then
						mConcepto.Item("66").Total = mConcepto.Item("66").Cap1
					ElseIf mConcepto.Item("66").Cap2 <> 0 Then
						mConcepto.Item("66").Total = mConcepto.Item("66").Cap2
					ElseIf mConcepto.Item("66").Cap3 <> 0 Then
						mConcepto.Item("66").Total = mConcepto.Item("66").Cap3
					Else
						mConcepto.Item("66").Total = mConcepto.Item("66").Cap1
					End If
				Else
					' Tops the bimonthly accumulation in mANUALES up to PolizaSeguroInfonavit.
					' Once the accumulation reaches the amount, the Total is 0.
					If mTrab.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
						' Example: a policy of 15 with 10 already accumulated charges 5 at the end
						' or in the middle of a bimester.
						If f.IsBimestreFin = True Then
							mConcepto.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mTrab.Item("66").AcumuladoBimestral
						ElseIf f.IsBimestreInicio = True Then
							' At the start of a bimester the full policy amount is charged and the
							' accumulated value is ignored.
							mConcepto.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit
						Else
							mConcepto.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mTrab.Item("66").AcumuladoBimestral
						End If
					Else
						mConcepto.Item("66").Total = 0
					End If
				End If
			Else
				mConcepto.Item("66").Total = 0
			End If
		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Only captured entries copy Cap1; otherwise the Total is left unchanged.
	''' </summary>
	Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
										   ByVal mPERIODO As CLS_PERIODO, _
										   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				If .Item("69").Capturado Then
					.Item("69").Total = .Item("69").Cap1
				End If
			End With
		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Same captured-only Cap1 rule as "69".
	''' </summary>
	Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
										   ByVal mPERIODO As CLS_PERIODO, _
										   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				If .Item("73").Capturado Then
					.Item("73").Total = .Item("73").Cap1
				End If
			End With
		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Cap1 is a number of hours priced at SueldoDiario / 8, so 3 hours at 240 a day give 90. A
	''' nonzero Cap2 is checked second and overrides that as a direct amount.
	''' </summary>
	Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
										   ByVal mPERIODO As CLS_PERIODO, _
										   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				Dim mTra As CLS_TRABAJADORc
				mTra = mTRABAJADOR
				.Item("77").Total = 0
				If .Item("77").Capturado Then
					If .Item("77").Cap1 <> 0 Then
						.Item("77").Total = mTra.SueldoDiario / 8 * .Item("77").Cap1
					End If

					If .Item("77").Cap2 <> 0 Then
						.Item("77").Total = .Item("77").Cap2
					End If
				End If
			End With
		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Captured-only Cap1 copy; otherwise the Total is left unchanged.
	''' </summary>
	Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
										   ByVal mPERIODO As CLS_PERIODO, _
										   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				If .Item("85").Capturado Then
					.Item("85").Total = .Item("85").Cap1
				End If
			End With
		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Captured-only Cap1 copy; otherwise the Total is left unchanged.
	''' </summary>
	Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
										   ByVal mPERIODO As CLS_PERIODO, _
										   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				If .Item("86").Capturado Then
					.Item("86").Total = .Item("86").Cap1
				End If
			End With
		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Cap1 is replaced by the value GetSobreGiro returns for this worker key, period sequence and
	''' period key, so any manual entry is discarded. The Total mirrors it.
	''' </summary>
	Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
										   ByVal mPERIODO As CLS_PERIODO, _
										   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				Dim mTra As CLS_TRABAJADORc = mTRABAJADOR
				Dim mPer As CLS_PERIODO = mPERIODO
				.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTra.Clave.Trim, mPer.SecuenciaActual, mPer.Clave)
				.Item("99").Total = .Item("99").Cap1
			End With
		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Applies only to workers whose TipoPago is "EFECTIVO", compared trimmed and
	''' case-insensitively. It must run after TOTA and DEDU are final; a second run finds TOTA
	''' already whole and adds 0.
	''' </summary>
	Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
									 ByVal mPERIODO As CLS_PERIODO, _
									 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				Dim Redondeo As Double
				Dim r As Double
				If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
					' Round uses the default to-even rule at .5, so 1234.5 becomes 1234 while
					' 1235.5 becomes 1236.
					Redondeo = Round(.Item("TOTA").Total, 0)
					' Example: TOTA 1234.56 becomes 1235, so REDO is −0.44 and DEDU drops by 0.44.
					' Rounding r to 2 decimals removes floating-point residue from the
					' subtraction.
					r = (.Item("TOTA").Total - Redondeo)
					r = Math.Round(r, 2)
					.Item("REDO").Total = r
					.Item("TOTA").Total = Redondeo
					.Item("DEDU").Total += .Item("REDO").Total
				End If
			End With
		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
		End Try
	End Function


End Class
