' Computes a worker's severance settlement by filling a keyed collection of payroll concepts. Each
' step either takes captured input (the Capturado flag and Cap1 to Cap3) or derives a value from
' the worker, the settlement record and the global parameters, then writes Total, Exento and
' Gravado. ProcesarCalculoFiniquito sets the order: day counts first, then income concepts and
' their exemptions, income totals, deductions with income tax, and finally net totals. Income
' steps add their taxable part to the PGR1 concept, and the tax step reads that sum, so every
' income step must run before it. Exemption caps are shared through EX concepts and through annual
' accumulations, and lookups read global tables of vacation balances, disabilities and absences.
Option Explicit On

Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Math

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
''' <summary>
''' Severance version of the payroll formulas. It overrides CLS_VELNENEX steps where a settlement differs
''' and adds settlement-only concepts. Every step catches its own exception and shows a message
''' instead of rethrowing, so a failure leaves that concept partly set and the run continues.
''' </summary>
Public Class CLS_VELNENEX_fin
	Inherits CLS_VELNENEX


#Region "  PERCEPCIONES FINIQUITO ________________________________________________________________________________ "


#Region "  HORAS EXTRAS "


#Region "  CLS_VELNENEX_fin.p_10_HORAS_EXTRAS_ "
	''' <summary>
	''' Overtime for the settlement. Concept 10 pays double hours, 11 pays triple hours, and 17 and
	''' 18 pay double days. The exempt parts of 10, 17 and 18 draw, in that order, on one cap of
	''' five days of UMA or minimum wage, multiplied by Emult. Each later concept only gets what the
	''' earlier EX totals leave of that cap, so the order of the three blocks matters.
	''' </summary>
	Overrides Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
										  ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
										  ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

		'	DESCRIPCION
		'   Calcula el valor del concepto:
		Try
			With mCONCEPTOS
				Dim t As CLS_TRABAJADOR = mTRABAJADOR

				' Reset before computing. Later blocks subtract EX10 from the shared cap, so a
				' stale EX10 from an earlier run would shrink their exemption.
				.Item("10").Total = 0
				.Item("11").Total = 0
				.Item("EX10").Total = 0

				' Emult doubles the cap once concept 10 has 9 or more captured hours. For example,
				' with a minimum wage of 250, 8 hours gives a cap of 250 × 5 × 1 = 1250 and 10
				' hours gives 2500.
				Dim Emult As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)

				If .Item("10").Capturado Then
					' Only one of Cap1 (hours) or Cap2 (a direct amount) may be set. If both are
					' set, or neither, Total keeps the zero from the reset. Hourly double pay is a
					' day's wage over 8, times 2: a daily wage of 400 and 3 hours gives 400 / 8 ×
					' 2 × 3 = 300.
					If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
						.Item("10").Total = t.SueldoDiario / 8 * 2 * .Item("10").Cap1
					End If
					If .Item("10").Cap1 = 0 And (.Item("10").Cap2) <> 0 Then
						.Item("10").Total = .Item("10").Cap2
					End If

					Dim XX As Double = IIf(.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * Emult

					' A worker earning at most the minimum wage has the whole amount exempt, and
					' nothing is added to PGR1 in this branch.
					If t.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
						.Item("EX10").Total = .Item("10").Total
						.Item("10").Exento = .Item("10").Total
						.Item("10").Gravado = .Item("10").Total - .Item("10").Exento
					Else
						' Half of the double-hour pay is exempt while that half fits under the
						' cap. With Total 300 and a cap of 1250, EX10 = 150 and 150 goes to PGR1.
						' With Total 3000, half is 1500 > 1250, so 1250 is exempt and 1750 is
						' taxable.
						If .Item("10").Total / 2 <= XX Then
							.Item("EX10").Total = .Item("10").Total / 2
							.Item("PGR1").Total += .Item("10").Total / 2
							.Item("10").Exento = .Item("10").Total / 2
							.Item("10").Gravado = .Item("10").Total - .Item("10").Exento
						Else
							.Item("EX10").Total = XX
							.Item("PGR1").Total += .Item("10").Total - XX
							.Item("10").Exento = XX
							.Item("10").Gravado = .Item("10").Total - .Item("10").Exento
						End If
					End If
				End If

				If .Item("11").Capturado Then
					' Triple hours are fully taxable: the hourly rate times 3 times the hours. For
					' example, 400 / 8 × 3 × 2 hours = 300, all added to PGR1.
					.Item("11").Total = t.SueldoDiario / 8 * 3 * .Item("11").Cap1
					.Item("PGR1").Total += .Item("11").Total
					.Item("11").Exento = 0
					.Item("11").Gravado = .Item("11").Total - .Item("11").Exento
				End If

				If .Item("17").Capturado Then
					If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
						' Concept 17 is priced per day, not per hour: the daily wage × 2 × Cap1.
						.Item("17").Total = t.SueldoDiario * 2 * .Item("17").Cap1
					End If
					If .Item("17").Cap1 = 0 And (.Item("17").Cap2) <> 0 Then
						.Item("17").Total = .Item("17").Cap2
					End If

					Dim XX As Double = IIf(.Item("17").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * Emult

					If t.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
						.Item("EX17").Total = .Item("17").Total
						.Item("17").Exento = .Item("17").Total
						.Item("17").Gravado = .Item("17").Total - .Item("17").Exento
					Else
						' The cap left for 17 is XX minus what concept 10 already used. With a cap
						' of 1250, EX10 = 1000 and Total 800, half (400) plus 1000 exceeds 1250.
						' So EX17 = 250, and 800 − 250 = 550 goes to PGR1.
						Dim X As Double = .Item("EX10").Total
						If .Item("17").Total / 2 + X <= XX Then
							.Item("EX17").Total = .Item("17").Total / 2
							.Item("PGR1").Total += .Item("17").Total / 2
							.Item("17").Exento = .Item("17").Total / 2
							.Item("17").Gravado = .Item("17").Total - .Item("17").Exento
						Else
							.Item("EX17").Total = XX - .Item("EX10").Total
							.Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
							.Item("17").Exento = XX - .Item("EX10").Total
							.Item("17").Gravado = .Item("17").Total - .Item("17").Exento
						End If
					End If
				End If

				If .Item("18").Capturado Then
					If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
						.Item("18").Total = t.SueldoDiario * 2 * .Item("18").Cap1
					End If
					If .Item("18").Cap1 = 0 And (.Item("18").Cap2) <> 0 Then
						.Item("18").Total = .Item("18").Cap2
					End If

					Dim XX As Double = IIf(.Item("18").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * Emult
					If t.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
						.Item("EX18").Total = .Item("18").Total
						.Item("18").Exento = .Item("18").Total
						.Item("18").Gravado = .Item("18").Total - .Item("18").Exento
					Else
						' Concept 18 competes for the same cap after both 10 and 17 have taken
						' their share. The exempt part is the half of Total or whatever of the cap
						' remains, whichever is smaller.
						If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= XX Then
							.Item("EX18").Total = .Item("18").Total / 2
							.Item("PGR1").Total += .Item("18").Total / 2
							.Item("18").Exento = .Item("18").Total / 2
							.Item("18").Gravado = .Item("18").Total - .Item("18").Exento
						Else
							.Item("EX18").Total = XX - .Item("EX10").Total - .Item("EX17").Total
							.Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total
							.Item("18").Exento = XX - .Item("EX10").Total - .Item("EX17").Total
							.Item("18").Gravado = .Item("18").Total - .Item("18").Exento
						End If
						' When EX10 and EX17 already exceed the cap, the subtraction goes
						' negative. Only EX18's Total is floored at zero here.
						If .Item("EX18").Total <= 0 Then .Item("EX18").Total = 0
					End If
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
		End Try
	End Function
#End Region

#End Region

#Region " VACACIONES "

#Region "  CLS_VELNENEX_fin.p_20A_prop VACACIONES "
	''' <summary>
	''' Proportional vacation pay (20A). A captured Cap1 is taken as an amount, and a captured Cap2
	''' as days times the daily wage. Otherwise the days are prorated from the entitlement over the
	''' days since the last anniversary. The result is fully taxable and added to PGR1.
	''' </summary>
	Function p_20A_VACACIONES_prop_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
									ByVal mPERIODO As CLS_PERIODO, _
									ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

		Dim t As CLS_TRABAJADORc = mTRABAJADOR
		With mCONCEPTOS
			Try
				If .Item("20A").Capturado Then
					If .Item("20A").Cap1 <> 0 Then
						.Item("20A").Total = (.Item("20A").Cap1)
					ElseIf .Item("20A").Cap2 <> 0 Then
						.Item("20A").Total = (.Item("20A").Cap2) * t.SueldoDiario
					Else : .Item("20A").Total = 0
					End If
					.Item("PGR1").Total += .Item("20A").Total
					.Item("20A").Exento = 0
					.Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
				Else
					Dim Fecha_Aniv_Actual As Date
					Dim Dias_Vac_x_Aniv As Integer
					Dim XDias As Double
					Dim XVacs As Double
					Dim XPvac As Double
					Dim XPpvac As Double

					' The anniversary comes from fnUltimoAniversario, which works relative to
					' today's date. When the leaving date falls before that anniversary, the code
					' steps back one year, so the count starts at the anniversary that precedes
					' the leaving date.
					Fecha_Aniv_Actual = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
					If t.FechaBaja < Fecha_Aniv_Actual Then
						Fecha_Aniv_Actual = DateAdd(DateInterval.Year, -1, Fecha_Aniv_Actual)
					End If

					' The day count is inclusive of both ends. For example, with an entitlement of
					' 12 days and 73 days since the anniversary, XDias = 12 / 365 × 73 = 2.4 days,
					' and at a daily wage of 400, XVacs = 960.
					Dias_Vac_x_Aniv = DateDiff(DateInterval.Day, Fecha_Aniv_Actual, mFINIQUITO.FechaBaja) + 1
					XDias = t.PrestacionVacaciones / 365 * Dias_Vac_x_Aniv
					XVacs = XDias * t.SueldoDiario
					XPvac = .Item("20A").Total
					XPpvac = t.PrestacionPrimaVacacional / 100

					' Cap1 is overwritten with the computed days, so the stored concept shows the
					' prorated day count next to the amount.
					.Item("20A").Cap1 = XDias
					.Item("20A").Total = XVacs
					.Item("PGR1").Total += XVacs
					.Item("20A").Exento = 0
					.Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
				End If
			Catch ex As Exception
				MessageBox.Show("CLS_VELNENEX_fin.p_20A_VACACIONES_prop_ : " & ex.Message)
			End Try
		End With
	End Function
#End Region

#Region "  CLS_VELNENEX_fin.p_20B_ VACACIONES"
	''' <summary>
	''' Pending vacation days (20B), computed only when captured: Cap1 days times the daily wage.
	''' The result is fully taxable and added to PGR1. The driver runs this after
	''' p_20B_LiqSaldoVacaciones, so when captured it replaces that step's Total with the same
	''' product and also counts it in PGR1.
	''' </summary>
	Function p_20B_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
							   ByVal mPERIODO As CLS_PERIODO, _
							   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		'DESCRIPCION
		'   Calcula el valor del concepto:
		'
		'SALIDAS
		'   Ninguna
		Dim t As CLS_TRABAJADORc = mTRABAJADOR

		With mCONCEPTOS
			Try
				If .Item("20B").Capturado Then
					If .Item("20B").Cap1 <> 0 Then
						.Item("20B").Total = .Item("20B").Cap1 * t.SueldoDiario
					Else
						.Item("20B").Total = 0
					End If
					.Item("PGR1").Total += .Item("20B").Total
					.Item("20B").Exento = 0
					.Item("20B").Gravado = .Item("20B").Total - .Item("20B").Exento
				End If
			Catch ex As Exception
				MessageBox.Show("p_20B_VACACIONES_  : " & ex.Message)
			End Try
		End With
	End Function
#End Region

#Region "  CLS_VELNENEX_fin.p_20B_LiqSaldoVacaciones "
	''' <summary>
	''' Pays the remaining vacation balance as concept 20B. The days come from captured Cap1, or,
	''' when the settlement says PagaVac is "SI", from the first matching row of the vacation
	''' balance table. This step does not add to PGR1.
	''' </summary>
	Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
									  ByVal mPERIODO As CLS_PERIODO, _
									  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

		'	DESCRIPCION
		'   Calcula el valor del concepto:
		'	
		'	ENTRADAS
		'   Ninguna
		'	SALIDAS
		'   Ninguna
		Try
			With mCONCEPTOS
				Dim rtvac() As DataRow
				Dim CAP1vac As Double = 0
				Dim CAP2prs As Integer = 0
				Dim CAP3drc As Integer = 0

				If .Item("20B").Capturado = True Then
					CAP1vac = .Item("20B").Cap1
				Else
					If mFINIQUITO.PagaVac = "SI" Then 'Calcula el numero de dias a pagar
						' The lookup is by worker key, and only the first matching row is read.
						' Its SALDO, PRESTACION and DURACION columns become Cap1, Cap2 and Cap3.
						rtvac = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & mFINIQUITO.ClaveTrabajador & "'")
						If rtvac.Length > 0 Then
							CAP1vac = rtvac(0)("SALDO")
							CAP2prs = rtvac(0)("PRESTACION")
							CAP3drc = rtvac(0)("DURACION")

							.Item("20B").Cap1 = CAP1vac
							.Item("20B").Cap2 = CAP2prs
							.Item("20B").Cap3 = CAP3drc
						End If
					End If
				End If
				' These are written unconditionally. When the concept is captured, or when no
				' balance row is found, Cap2 and Cap3 end up zero, and in the second case Cap1
				' does too.
				.Item("20B").Cap1 = CAP1vac
				.Item("20B").Cap2 = CAP2prs
				.Item("20B").Cap3 = CAP3drc

				'		SI ES PERCEPCION GRAVADA
				.Item("20B").Total = CAP1vac * mTRABAJADOR.SueldoDiario
				.Item("20B").Exento = 0
				.Item("20B").Gravado = .Item("20B").Total
			End With
		Catch ex As Exception
			MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
		End Try
	End Function
#End Region

#End Region

#Region "  AGUINALDO "

#Region "  CLS_VELNENEX_fin.p_30_FS_PERCEPCION_GRAVADA_(30) "
	''' <summary>
	''' Year-end bonus (30). A captured Cap1 or Cap2 is a direct amount. Otherwise the bonus is
	''' prorated over the days worked in the leaving year, less absences and disabilities. The
	''' exempt part is then limited by a yearly cap of 30 days of UMA or minimum wage, less what was
	''' already exempted this year.
	''' </summary>
	Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
							 ByVal mPERIODO As CLS_PERIODO, _
							 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
							 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

		'	DESCRIPCION
		'   Calcula el valor del concepto.
		'   El calculo se hace en base al numero de dias laborados en el año.
		'
		'	ENTRADAS
		'   Ninguna
		'	SALIDAS
		'   Ninguna
		Try
			With mCONCEPTOS
				Dim t As CLS_TRABAJADOR = mTRABAJADOR

				If .Item("30").Capturado Then
					If .Item("30").Cap1 <> 0 Then
						.Item("30").Total = .Item("30").Cap1
					ElseIf (.Item("30").Cap2) <> 0 Then
						.Item("30").Total = (.Item("30").Cap2)
					Else
						.Item("30").Total = 0
					End If
				Else

					Dim Inicio_Año As Date
					' The year is the year of the leaving date. Day and month
					' are both 1, so the text parses the same in any date order.
					Inicio_Año = "01/01/" & mFINIQUITO.FechaBaja.Year.ToString()

					' If the worker was hired during the leaving year, the count starts at the
					' hiring date instead of January 1.
					If mFINIQUITO.FechaIngreso >= Inicio_Año Then
						Inicio_Año = mFINIQUITO.FechaIngreso
					End If

					Dim dtAUSENZ As DataTable
					Dim fltr As String
					Dim dias_Ausentismo As Integer = 0
					Dim dias_Incapacidades As Integer = 0
					dtAUSENZ = t.GetAusentismos()
					If Not dtAUSENZ Is Nothing Then
						' Only absence types F, P, X and S reduce the bonus days. The dates use
						' the month/day/year order inside # delimiters that DataTable.Select
						' filters expect.
						fltr = "(fecha_ausentismo>=#" & Format(Inicio_Año, "MM/dd/yyyy") & _
							   "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & _
							   "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
						dias_Ausentismo = dtAUSENZ.Select(fltr).Length
					End If
					If Not gdtINCAPACIDADES Is Nothing Then
						' Disabilities are counted per row of the global disability table for this
						' worker within the same date range, written here as day/month/year text.
						fltr = "(CLAVE_TRABAJADOR = '" & t.Clave & "') and (fecha>='" & Format(Inicio_Año, "dd/MM/yyyy") & "' and fecha<='" & Format(mFINIQUITO.FechaBaja, "dd/MM/yyyy") & "')"
						dias_Incapacidades = gdtINCAPACIDADES.Select(fltr).Length
					End If
					'Hacer query para saber los ausentismos
					Dim Dias_A_Pagar As Integer = DateDiff(DateInterval.Day, Inicio_Año, mFINIQUITO.FechaBaja) + 1 - (dias_Ausentismo + dias_Incapacidades)
					Dim PorDia As Double = t.PrestacionAguinaldo / 365
					Dim NumDias As Integer = Dias_A_Pagar
					Dim NumAgui As Double = PorDia * NumDias * t.SueldoDiario
					.Item("30").Cap1 = (PorDia * NumDias)
					.Item("30").Total = NumAgui
				End If

				' The exempt cap is 30 days of UMA or minimum wage, minus the EX30 already
				' accumulated this year, floored at zero. For example, a UMA of 100 gives 3000.
				' With 1000 already exempted, 2000 remains, and a bonus of 2975 splits into 2000
				' exempt and 975 taxable.
				Dim XEXENTO_ As Double = IIf(.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
				XEXENTO_ = XEXENTO_ - mANUALES.Item("EX30").AcumuladoAnual
				XEXENTO_ = IIf(XEXENTO_ <= 0, 0, XEXENTO_)
				' Three cases: the bonus is above a positive remaining cap (cap exempt, rest
				' taxable), within it (fully exempt), or the cap is used up (fully taxable).
				' Concept 30 is not added to PGR1 here.
				If .Item("30").Total > XEXENTO_ And XEXENTO_ > 0 Then
					.Item("EX30").Total = XEXENTO_
					.Item("30").Exento = XEXENTO_
					.Item("30").Gravado = .Item("30").Total - .Item("30").Exento
				ElseIf .Item("30").Total <= XEXENTO_ And XEXENTO_ > 0 Then
					.Item("EX30").Total = .Item("30").Total
					.Item("30").Exento = .Item("30").Total
					.Item("30").Gravado = .Item("30").Total - .Item("30").Exento
				ElseIf XEXENTO_ = 0 Then
					.Item("EX30").Total = 0
					.Item("30").Exento = 0
					.Item("30").Gravado = .Item("30").Total - .Item("30").Exento
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
		End Try
	End Function
#End Region

#End Region

#Region "  GRATIFICACION_RETIRO "

#Region "  CLS_VELNENEX_fin.p_32_GRATIFICACION_RETIRO_ "
	''' <summary>
	''' Retirement gratuity (32). A captured Cap1 is days at the daily wage, and a captured Cap2 is
	''' an amount. Otherwise the settlement amount takes priority, then months counted as 30 days
	''' each, then days. Cap1 records the equivalent days. If all three settlement fields are zero,
	''' nothing is written.
	''' </summary>
	Function p_32_GRATIFICACION_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
										ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

		'	DESCRIPCION
		'   Calcula el valor del concepto.
		'	ENTRADAS
		'   Ninguna
		'	SALIDAS
		'   Sin uso
		Try
			If mCONCEPTOS.Item("32").Capturado = True Then
				If mCONCEPTOS.Item("32").Cap1 <> 0 Then
					mCONCEPTOS.Item("32").Total = (mCONCEPTOS.Item("32").Cap1) * mTRABAJADOR.SueldoDiario
				ElseIf (mCONCEPTOS.Item("32").Cap2) <> 0 Then
					mCONCEPTOS.Item("32").Total = (mCONCEPTOS.Item("32").Cap2)
				Else
					mCONCEPTOS.Item("32").Total = 0
				End If
			Else
				If mFINIQUITO.IndemnizacionMonto <> 0 Then
					' The amount is converted back to days for display. For example, 36000 at a
					' daily wage of 400 gives Cap1 = 90.
					mCONCEPTOS.Item("32").Cap1 = mFINIQUITO.IndemnizacionMonto / mTRABAJADOR.SueldoDiario
					mCONCEPTOS.Item("32").Total = mFINIQUITO.IndemnizacionMonto
				ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
					' Each month counts as 30 days. For example, 3 months gives 90 days, and 90 ×
					' 400 = 36000.
					mCONCEPTOS.Item("32").Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
					mCONCEPTOS.Item("32").Total = ((mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario)
				ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
					mCONCEPTOS.Item("32").Cap1 = mFINIQUITO.IndeminizacionDias
					mCONCEPTOS.Item("32").Total = (mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario)
				End If
			End If
		Catch ex As Exception
			MessageBox.Show("p_32_GRATIFICACION_RETIRO_ : " & ex.Message)
		End Try
	End Function
#End Region

#Region "  CLS_VELNENEX_fin.p_32A_INDEMNIZACION_ "
	''' <summary>
	''' Indemnity (32A), using the same priority as p_32_GRATIFICACION_RETIRO_. A captured Cap1
	''' (days) or Cap2 (amount) comes first. Otherwise the settlement's seniority amount, then its
	''' months as 30-day blocks, then its days.
	''' </summary>
	Function p_32A_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
								  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
		'	ENTRADAS
		'   Ninguna
		'	SALIDAS
		'   Sin uso
		Try
			If mCONCEPTOS.Item("32A").Capturado = True Then
				If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
					mCONCEPTOS.Item("32A").Total = (mCONCEPTOS.Item("32A").Cap1) * mTRABAJADOR.SueldoDiario
				ElseIf (mCONCEPTOS.Item("32A").Cap2) <> 0 Then
					mCONCEPTOS.Item("32A").Total = (mCONCEPTOS.Item("32A").Cap2)
				Else
					mCONCEPTOS.Item("32A").Total = 0
				End If

			Else
				If mFINIQUITO.AntiguedadMonto <> 0 Then
					mCONCEPTOS.Item("32A").Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
					mCONCEPTOS.Item("32A").Total = mFINIQUITO.AntiguedadMonto
				ElseIf mFINIQUITO.AntiguedadMeses <> 0 Then
					mCONCEPTOS.Item("32A").Cap1 = (mFINIQUITO.AntiguedadMeses * 30)
					mCONCEPTOS.Item("32A").Total = ((mFINIQUITO.AntiguedadMeses * 30) * mTRABAJADOR.SueldoDiario)
				ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
					mCONCEPTOS.Item("32A").Cap1 = mFINIQUITO.AntiguedadDias
					mCONCEPTOS.Item("32A").Total = (mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario)

				End If
			End If
		Catch ex As Exception
			MessageBox.Show("p_32A_INDEMNIZACION_ : " & ex.Message)
		End Try
	End Function
#End Region

#End Region

#Region "  PRIMA DE ANTIGUEDAD "

#Region "  CLS_VELNENEX_fin.p_33_PRIMA_ANTIGUEDAD_ "
	''' <summary>
	''' Seniority premium (33). The daily wage used is capped at twice the UMA when AplicaUma is
	''' "SI", otherwise at twice the minimum wage.
	''' </summary>
	Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
									ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

		'	DESCRIPCION
		'   Calcula el valor del concepto.
		'	SALIDAS
		'   Sin uso

		Try
			Dim Salario As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


			If mCONCEPTOS.Item("33").Capturado = True Then
				If mCONCEPTOS.Item("33").Cap1 <> 0 Then
					' When captured, Cap1 days are paid at the capped wage. For example, with a
					' minimum wage of 250 the cap is 500, so a worker earning 600 is paid 500 per
					' day.
					If mTRABAJADOR.SueldoDiario > Salario * 2 Then
						mCONCEPTOS.Item("33").Total = (mCONCEPTOS.Item("33").Cap1) * (Salario * 2)
					Else
						mCONCEPTOS.Item("33").Total = (mCONCEPTOS.Item("33").Cap1) * mTRABAJADOR.SueldoDiario
					End If
				ElseIf (mCONCEPTOS.Item("33").Cap2) <> 0 Then
					mCONCEPTOS.Item("33").Total = (mCONCEPTOS.Item("33").Cap2)
				Else
					mCONCEPTOS.Item("33").Total = 0
				End If
			Else
				' Not captured: capped wage × premium days per year × seniority. For example, 500
				' × 12 × 5 = 30000. Cap1 stores the premium days from the settlement.
				If mTRABAJADOR.SueldoDiario > Salario * 2 Then
					mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
					mCONCEPTOS.Item("33").Total = ((Salario * 2) * mFINIQUITO.PrimaAntiguedad) * mTRABAJADOR.Antiguedad
				Else
					mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
					mCONCEPTOS.Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * mTRABAJADOR.Antiguedad
				End If
			End If

		Catch ex As Exception
			MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
		End Try
	End Function
#End Region

#End Region

#End Region

#Region "  DEDUcCIONES    FINIQUITO ___________________________________________________________ "



#Region "  CLS_VELNENEX_fin.p_45_VALES_DESPENSA_fin_ "
	''' <summary>
	''' Grocery vouchers for the settlement (45). The worked days are the sum of DVIG, DVAC and
	''' DPEND, so the day-count steps must have run first. The exempt part is written to EX49 and to
	''' concept 45's Exento.
	''' </summary>
	Function p_45_VALES_DESPENSA_fin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
									  ByVal mPERIODO As CLS_PERIODO, _
									  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mAnuales As CLS_COLLECTION_CONCEPTOS)

		Dim t As CLS_TRABAJADORc = Nothing
		Try
			t = mTRABAJADOR
			With mCONCEPTOS
				Dim TotalDiasTrabajados As Double
				Dim i0 As Double
				Dim XTotalMaximo As Double
				Dim ValesDepensa As Double
				Dim PorcentajeVales As Double

				Dim i1 As Double
				Dim i2 As Double

				' This is the day base used both for the voucher rate and for the 11-per-day cap
				' of the non-"S" branch.
				TotalDiasTrabajados = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total

				'	MAXIMO SEMANAL
				i0 = IIf(.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
				' The default cap is 30 days of UMA or minimum wage, rounded. It is replaced below
				' when the amount is not captured.
				XTotalMaximo = i0 * 30
				XTotalMaximo = Round(XTotalMaximo, 0)


				If .Item("45").Capturado Then
					' A captured Cap1 is used as the amount without applying the cap.
					ValesDepensa = .Item("45").Cap1
				Else
					' Worker types whose first letter is "S" get a rate per day worked and a cap
					' of 15.2 days of UMA or minimum wage. For example, a rate of 50 over 15 days
					' gives 750 against a cap of round(100 × 15.2) = 1520.
					If Mid(t.TipoTrabajador.Trim, 1, 1) = "S" Then
						PorcentajeVales = gPARAMS02.ValesDespensaSc
						i1 = PorcentajeVales * TotalDiasTrabajados

						'	Calculo el TOPE MAXIMO SEMANAL 
						XTotalMaximo = i0 * 15.2
						XTotalMaximo = Round(XTotalMaximo, 0)

						ValesDepensa = i1
					Else
						' Other worker types get a percentage of salary (01) plus vacations (20),
						' capped at 11 per day worked.
						PorcentajeVales = gPARAMS02.ValesDespensaCp
						i1 = (.Item("01").Total + .Item("20").Total) * PorcentajeVales
						XTotalMaximo = 11 * TotalDiasTrabajados
						ValesDepensa = i1
					End If
					'	VALDEP <= XTotalMaximo
					ValesDepensa = IIf(ValesDepensa <= XTotalMaximo, ValesDepensa, XTotalMaximo)
				End If


				' Rounding keeps the integer part unless the fraction exceeds one half, so an
				' exact .5 rounds down. For example, 750.5 becomes 750 and 750.6 becomes 751.
				If ValesDepensa - Decimal.Truncate(ValesDepensa) > 0.5 Then
					ValesDepensa = Decimal.Truncate(ValesDepensa) + 1
				Else
					ValesDepensa = Decimal.Truncate(ValesDepensa)
				End If

				.Item("45").Total = ValesDepensa

				'		Exento
				'		p45-exento-finiquito-vdc = MINIMO(p45,combina(p45<=p49exento))
				i2 = IIf(ValesDepensa <= XTotalMaximo, .Item("45").Total, XTotalMaximo)

				.Item("EX49").Total = i2
				.Item("45").Exento = i2
				.Item("45").Gravado = .Item("45").Total - .Item("45").Exento

			End With
		Catch ex As Exception
			MessageBox.Show("p_45_VALES_DESPENSA_fin_ (" & t.Clave.Trim & "): " & ex.Message)
		End Try
	End Function
#End Region

#End Region

#Region "  OTROS "

#Region "  CLS_VELNENEX_fin.p_70_Diferencia_TipoCambio_ "
	''' <summary>
	''' Exchange-rate difference (70). A captured Cap1 becomes Total, and whatever Total holds is
	''' then added to PGR1 as fully taxable income.
	''' </summary>
	Function p_70_Diferencia_TipoCambio_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				If .Item("70").Capturado Then
					.Item("70").Total = .Item("70").Cap1
				End If
				' Variables acumuladas que usaran los calculos propios del concepto, cuando no incluyen todos los demas conceptos
				'
				' Esta variable "PGR1" debe ir inmediatamente despues de haber con. el ultimo concepto percepcion y deducciones, hay conceptos que toman 
				' el acumulado de esta variable para realizar su calculo
				.Item("PGR1").Total += .Item("70").Total
				.Item("70").Exento = 0
				.Item("70").Gravado = .Item("70").Total - .Item("70").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_70_Diferencia_TipoCambio_ : " & ex.Message)
		End Try
	End Function
#End Region
#End Region


#Region "  CLS_VELNENEX_fin,d__51_ISPT_ "
	''' <summary>
	''' The settlement tax entry point that the driver calls. All the work is delegated to
	''' CalculaISRFiniquitoIncisoC, and AplicaPagoSubs is passed through unchanged.
	''' </summary>
	Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
													   ByVal mPERIODO As CLS_PERIODO, _
													   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
													   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
													   ByVal AplicaPagoSubs As Boolean)

		'   SALIDA
		'   Total de Impuestos
		Try
			Call CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
			Exit Function

		Catch ex As Exception
			MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
		End Try


	End Function


	'************************************************************************************************************
	'************************************************************************************************************

	Overrides Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
								  ByVal mPERIODO As CLS_PERIODO, _
								  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
								  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
		'   SALIDA
		'   Total de Impuestos
		Try
			' Monthly-projected income tax. A captured Cap1 on 51 or 51A wins. Otherwise the
			' taxable income is projected to a 30.4166-day month, looked up in the tax table (113)
			' and the employment subsidy table (115), and both results are prorated back to the
			' days paid. The subsidy is then netted against the tax into 51.
			Dim t As CLS_TRABAJADORc = mTRABAJADOR

			With mCONCEPTOS
				If .Item("51").Capturado Then
					If .Item("51").Cap1 <> 0 Then
						.Item("51").Total = .Item("51").Cap1
					End If
				ElseIf .Item("51A").Capturado Then
					If .Item("51A").Cap1 <> 0 Then
						.Item("51A").Total = .Item("51A").Cap1
					End If
				Else
					'	recalcula
					'	*******************************************************************************
					'	OBTIENE LA TABLA ACTUAL
					'	BUSCA EL VALOR EXACTO DE I13 DE TABLA ACTUAL 
					'	SI ESTA EN RANGO ASIGNA LA TABLA ACTUAL
					'	SI ES MENOR TOMA LA COLUMNA (ROW) ANTERIOR
					'	SI ES MAYOR CONSULTA SI ESTA EN LA COLUMNA SIGUIENTE. SI 
					'	*******************************************************************************
					Dim i1 As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total 'dias a pagar del mes
					' Days already paid earlier in the same month come from the monthly
					' accumulations. Outside the first period of the month they join the current
					' days, so the projection covers the month to date.
					Dim i2 As Double = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual        'dias ya pagados del mes
					Dim i5 As Double

					Dim XLimInf As Double       '6	limite inferior 036
					Dim XCuotaF As Double       '7	cuota fija 036
					Dim XPorExc As Double       '8	por ciento aplicable 036
					Dim XExceden As Double       '9	excedente 036
					Dim XImpTABLA115 As Double
					Dim XCreditoISR As Double
					Dim XCalISRMens As Double


					' For example, a PGR1 of 6000 over 15 days projects to 6000 / 15 × 30.4166 ≈
					' 12166.64. With zero days, the raw PGR1 is used unprojected.
					If mPERIODO.IsMesInicio Then
						If i1 > 0 Then
							i5 = ((.Item("PGR1").Total / i1) * 30.4166) * 1
						Else
							i5 = .Item("PGR1").Total
						End If
					Else
						If (i1 + i2) > 0 Then
							i5 = ((.Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual) / (i1 + i2)) * 30.4166
						Else
							i5 = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual
						End If
					End If

					' A captured PGR1 (first non-zero of Cap1 to Cap3) replaces both the taxable
					' base and the projection, and uses only the current period's days.
					If .Item("PGR1").Cap1 <> 0 Then
						.Item("PGR1").Total = .Item("PGR1").Cap1
						i5 = IIf(i1 > 0, (.Item("PGR1").Total / i1) * 30.4166, .Item("PGR1").Total)
					ElseIf .Item("PGR1").Cap2 <> 0 Then
						.Item("PGR1").Total = .Item("PGR1").Cap2
						i5 = IIf(i1 > 0, (.Item("PGR1").Total / i1) * 30.4166, .Item("PGR1").Total)
					ElseIf .Item("PGR1").Cap3 <> 0 Then
						.Item("PGR1").Total = .Item("PGR1").Cap3
						i5 = IIf(i1 > 0, (.Item("PGR1").Total / i1) * 30.4166, .Item("PGR1").Total)
					End If

					'	BUSCA TABLA ISR
					Dim xTM1 As CLS_TABLAS_IMPUESTOS
					Dim xTM2 As CLS_TABLAS_IMPUESTOS
					xTM1 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(i5)
					xTM2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(i5)

					XLimInf = xTM1.LimiteInferior
					XCuotaF = xTM1.CuotaFija
					XPorExc = xTM1.Excedente / 100
					' The tax is the excess over the bracket's lower limit, times the bracket
					' rate, plus the fixed fee. The bracket percentage is divided by 100 first.
					XExceden = i5 - XLimInf			 'excedente AL LIMITE INFERIOR

					'   10 isr mensual
					XImpTABLA115 = (XExceden * XPorExc) + XCuotaF
					If mPERIODO.IsMesInicio Then
						If i1 > 0 Then
							' The monthly tax is scaled back to the days paid. After the first
							' period of the month, the tax already withheld this month is
							' subtracted, so IMP1 holds only this period's share.
							XImpTABLA115 = (XImpTABLA115 / (30.4166)) * i1
						End If
						.Item("IMP1").Total = XImpTABLA115
					Else
						If (i1 + i2) > 0 Then
							XImpTABLA115 = (XImpTABLA115 / (30.4166)) * (i1 + i2)
						End If
						.Item("IMP1").Total = XImpTABLA115 - mANUALES.Item("IMP1").AcumuladoMensual
					End If

					'	cred sub al empleo mensual 
					XCreditoISR = xTM2.CuotaFija
					If mPERIODO.IsMesInicio Then
						If i1 > 0 Then
							XCreditoISR = (XCreditoISR / (30.4166)) * i1
						End If
						.Item("CRED").Total = XCreditoISR
					Else
						If (i1 + i2) > 0 Then
							XCreditoISR = (XCreditoISR / (30.4166)) * (i1 + i2)
						End If
						.Item("CRED").Total = XCreditoISR - mANUALES.Item("CRED").AcumuladoMensual
					End If


					'	Si sobra el credito los dejo en cero
					'	*******************************************************************************
					'	*******************************************************************************
					'	SI EXISTE VALOR DE CREDITO y DEDUCIBLE
					'	CALCULAMOS EL VALOR DE LA DEDUCCION SUBSIDIO 

					If .Item("CRED").Cap1 <> 0 Then
						.Item("CRED").Total = .Item("CRED").Cap1
					ElseIf .Item("CRED").Cap2 <> 0 Then
						.Item("CRED").Total = .Item("CRED").Cap2
					ElseIf .Item("CRED").Cap3 <> 0 Then
						.Item("CRED").Total = .Item("CRED").Cap3
					End If

					XCalISRMens = .Item("IMP1").Total - .Item("CRED").Total

					' Only a positive net tax becomes deduction 51. A credit larger than the tax
					' leaves both 51 and 51A at zero at this point.
					If XCalISRMens > 0 Then
						.Item("51").Total = XCalISRMens
						.Item("51A").Total = 0
					Else
						.Item("51").Total = 0
						.Item("51A").Total = 0
					End If

					'	30/Octubre/2009 - Agregado devolucion de ISR		
					If mPERIODO.IsMesFin Then
						Dim xNumDiasMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
						Dim XTotDias As Double = 0

						XTotDias += .Item("DVIG").Total + _
								.Item("SEPD").Total + _
								.Item("DPEND").Total + _
								.Item("DVAC").Total
						XTotDias -= .Item("DAUS").Total + _
								IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total)

						XTotDias += mANUALES.Item("DVIG").AcumuladoMensual + _
								mANUALES.Item("SEPD").AcumuladoMensual + _
								mANUALES.Item("DPEND").AcumuladoMensual + _
								mANUALES.Item("DVAC").AcumuladoMensual
						XTotDias -= mANUALES.Item("DAUS").AcumuladoMensual + _
								IIf(mANUALES.Item("DINCAP").AcumuladoMensual < 0, mANUALES.Item("DINCAP").AcumuladoMensual * -1, mANUALES.Item("DINCAP").AcumuladoMensual)

						' With a refund: 800 receives the tax as a positive amount, and 51A gets
						' the credit per calendar day times the net days, as a negative value. If
						' the total income is zero or less, the tax, credit and refund are all
						' cleared.
						If t.Aplica_Dev_ISR = True And .Item("IMP1").Total < 0 Then
							.Item("800").Total = .Item("IMP1").Total * -1
							.Item("51").Total = 0
							.Item("51A").Total = (.Item("CRED").Total / xNumDiasMes) * XTotDias * -1
							If .Item("PERC").Total <= 0 Then
								.Item("IMP1").Total = 0
								.Item("CRED").Total = 0
								.Item("800").Total = 0
							End If
						ElseIf t.Aplica_Dev_ISR = False And .Item("IMP1").Total < 0 Then
							.Item("IMP1").Total = 0
							.Item("CRED").Total = 0
							.Item("51").Total = 0
							.Item("51A").Total = 0
						End If
					End If
				End If

				' A captured IMP1 is applied after 51 has been set, so it changes the reported tax
				' but not deduction 51.
				If .Item("IMP1").Capturado Then
					If .Item("IMP1").Cap1 <> 0 Then
						.Item("IMP1").Total = .Item("IMP1").Cap1
					ElseIf .Item("IMP1").Cap2 <> 0 Then
						.Item("IMP1").Total = .Item("IMP1").Cap2
					ElseIf .Item("IMP1").Cap3 <> 0 Then
						.Item("IMP1").Total = .Item("IMP1").Cap3
					End If
				End If
			End With
			'***************************************************************************************************************
			'***************************************************************************************************************
		Catch ex As Exception
			MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
		End Try


	End Function


#End Region

#Region "  CLS_VELNENEX_fin.d_51x_REGLAMENTO_86_ "
	Overrides Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
											ByVal mPERIODO As CLS_PERIODO, _
											ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		'	DESCRIPCION
		'   calcula el reglamento 86 de:		Prima Vacacional(21) y Aguinaldo(30)
		'   SALIDAS
		'   Ninguna

		Dim ISRDEL_MES As CLS_IMPUESTOS = New CLS_IMPUESTOS
		Dim ISRAGUINALDO As CLS_IMPUESTOS = New CLS_IMPUESTOS
		Dim ISRPRIMA_VACACIONAL As CLS_IMPUESTOS = New CLS_IMPUESTOS

		Try

			Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

			Dim SUELDO_X_DIAS_DEL_MES As Double
			Dim ISADHV As Double

			Dim Prima_Vacacional As Double
			Dim DiasVacAguin As Integer
			Dim ISRAGUI_Y_PREVAC As Double

			Dim SueldoDelMesACTUAL As Double
			' The monthly salary is the daily wage times the calendar days of the month in which
			' the period starts, and its tax is the baseline for both concepts.
			DiasVacAguin = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
			SueldoDelMesACTUAL = mTRABAJADOR.SueldoDiario * DiasVacAguin
			ISRDEL_MES.CalculoReglamento113_(SueldoDelMesACTUAL)
			'	CALCULO REGLAMENTO86
			If mC.Item("30").Reglamento = 86 Then
				'ISFINIQUITO-S1-2011	ISR(Aguinaldo + 21 veces el aguinaldo) - ISR(Sueldo mensual) entre
				'ISFINIQUITO-S1-2011	Aguinaldo + 21 veces el aguinaldo entre dias del periodo de pago

				'ISFINIQUITO-S1-2011	C8*(P60-EXENTO)/365 ""y multiplica los dias del periodo en que se retira,
				'ISFINIQUITO-S1-2011	multiplica todo por 21 veces ingresobruto
				'=(P30-GRAVADO/365)*30.4*(PROMEDIO_DIA_ACTUAL_ISR))+(PROMEDIO_DIA_ACTUAL_ISR*30.4)

				Dim XAguinaldo As Double = mC.Item("30").Total - mC.Item("EX30").Total		'	c8 - exento
				' The monthly slice of the bonus is its taxable part / 365 × 30.4. For example,
				' 3650 taxable gives 304. If the tax rises by 30, the rate is 30 / 304 ≈ 0.0987,
				' and the tax on the bonus is 3650 × 0.0987 ≈ 360.
				Dim XIngBRU_X_No_DIAS As Double = XAguinaldo / 365 * 30.4
				Dim ISGMADV As Double = SueldoDelMesACTUAL + XIngBRU_X_No_DIAS
				ISRAGUINALDO.CalculoReglamento113_(ISGMADV)
				ISADHV = (ISRAGUINALDO.ISPT - ISRDEL_MES.ISPT)
				' A zero slice would divide by zero, so the bonus tax is set to zero instead.
				If XIngBRU_X_No_DIAS <> 0 Then
					SUELDO_X_DIAS_DEL_MES = ISADHV / XIngBRU_X_No_DIAS
					ISRAGUI_Y_PREVAC = XAguinaldo * SUELDO_X_DIAS_DEL_MES
				Else
					ISRAGUI_Y_PREVAC = 0
				End If
			Else
				ISRAGUI_Y_PREVAC = 0
			End If

			'	PRIMA VACACIONAL
			If mC.Item("21").Reglamento = 86 Then
				'ISFINIQUITO-S1-2011	ISR(Aguinaldo + 21 veces el aguinaldo) - ISR(Sueldo mensual) entre
				'ISFINIQUITO-S1-2011	Pvacac +  Pprima vacac entre dias del periodo de pago

				'ISFINIQUITO-S1-2011	C8*(P60-EXENTO)/365 ""y multiplica los dias del periodo en que se retira,
				'ISFINIQUITO-S1-2011	multiplica todo por 21 veces ingresobruto
				'=(P30-GRAVADO/365)*30.4*(PROMEDIO_DIA_ACTUAL_ISR))+(PROMEDIO_DIA_ACTUAL_ISR*30.4)

				Dim M_GRAVADO As Double = mC.Item("21").Total - mC.Item("EX21").Total
				' The vacation premium uses the same spreading with its own taxable part (21 minus
				' EX21). ISADHV and SUELDO_X_DIAS_DEL_MES are reused, so the bonus values are
				' overwritten by then.
				Dim XPVacac As Double = M_GRAVADO / 365 * 30.4
				Dim ISMGPV As Double = SueldoDelMesACTUAL + XPVacac

				ISRPRIMA_VACACIONAL.CalculoReglamento113_(ISMGPV)
				ISADHV = (ISRPRIMA_VACACIONAL.ISPT - ISRDEL_MES.ISPT)

				If XPVacac <> 0 Then
					SUELDO_X_DIAS_DEL_MES = ISADHV / XPVacac
					Prima_Vacacional = M_GRAVADO * SUELDO_X_DIAS_DEL_MES
				Else
					Prima_Vacacional = 0
				End If
			Else
				Prima_Vacacional = 0
			End If

			' Both results must be computed before this sum. The driver runs this after the income
			' tax and before d_51B_AJUSTE_ISPT_.
			mC.Item("51B").Total = ISRAGUI_Y_PREVAC + Prima_Vacacional


		Catch ex As Exception
			MessageBox.Show("CLS_FLAMENCO.d__REGLAMENTO_86_ : " & ex.Message)
		End Try
	End Function

#End Region


#Region "  CLS_VELNENEX_P.d_51xx_REGLAMENTO_79_ "
	Overrides Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, _
											 ByVal mPERIODO As CLS_PERIODO, _
											 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		'   SALIDAS
		'   Ninguna

		Dim mC As CLS_COLLECTION_CONCEPTOS
		' Tax under rule 79. The effective tax rate of one month's salary is applied to the PGR3
		' amount and written to 51C. A captured 51C then replaces it with the first non-zero Cap,
		' or with zero if all three are zero.
		Dim DiasVacAguin As Integer
		Dim SueldoDelMesACTUAL As Double
		Dim ISRreglamento As Double = 0
		Dim ImpISRReglamento As Double
		Dim ISRgravpProporc As CLS_IMPUESTOS = New CLS_IMPUESTOS

		Try
			mC = mCONCEPTOS

			DiasVacAguin = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
			SueldoDelMesACTUAL = mTRABAJADOR.SueldoDiario * DiasVacAguin
			ISRgravpProporc.CalculoReglamento113_(SueldoDelMesACTUAL)

			' The rate is computed only when the monthly tax is positive, which also keeps the
			' division away from a zero salary. For example, a tax of 1200 on 12000 is 0.1, and a
			' PGR3 of 5000 gives 500.
			If ISRgravpProporc.ISPT > 0 Then
				ISRreglamento = ISRgravpProporc.ISPT / SueldoDelMesACTUAL
				ImpISRReglamento = mC.Item("PGR3").Total * ISRreglamento
				mC.Item("51C").Total = ImpISRReglamento
			End If
			If mC.Item("51C").Capturado Then
				If mC.Item("51C").Cap1 <> 0 Then
					mC.Item("51C").Total = mC.Item("51C").Cap1
				ElseIf (mC.Item("51C").Cap2) <> 0 Then
					mC.Item("51C").Total = mC.Item("51C").Cap2
				ElseIf (mC.Item("51C").Cap3) <> 0 Then
					mC.Item("51C").Total = mC.Item("51C").Cap3
				Else
					mC.Item("51C").Total = 0
				End If
			End If

		Catch ex As Exception
			MessageBox.Show("CLS_FLAMENCO.d_51xx_REGLAMENTO_79_ : " & ex.Message)
		End Try
	End Function
#End Region

#Region "  CLS_VELNENEX_FIN.d_58_CUOTA_SINDICAL_ "
	Overrides Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
											ByVal mPERIODO As CLS_PERIODO, _
											ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		'		DESCRIPCION
		'		El concepto es un descuento fijo para todos los trabajadores

		'		SALIDAS
		'		Total

		Try
			' Union dues (58) are set only when captured: Cap1, or zero if Cap1 is zero. When not
			' captured, Total is left as it was.
			With mCONCEPTOS
				If .Item("58").Capturado Then
					If .Item("58").Cap1 <> 0 Then
						.Item("58").Total = .Item("58").Cap1
					Else
						.Item("58").Total = 0
					End If
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
		End Try
	End Function
#End Region

#Region "  CLS_VELNENEX_fin.d_60_SEG_VIDA_CROC_ "
	Overrides Function d_60_SEG_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
										   ByVal mPERIODO As CLS_PERIODO, _
										   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			' Life insurance (60) takes the first non-zero Cap when captured. If the concept is
			' not captured, or all Caps are zero, Total is left unchanged.
			With mCONCEPTOS
				If .Item("60").Capturado Then
					If .Item("60").Cap1 <> 0 Then
						.Item("60").Total = .Item("60").Cap1
					ElseIf (.Item("60").Cap2) <> 0 Then
						.Item("60").Total = .Item("60").Cap2
					ElseIf (.Item("60").Cap3) <> 0 Then
						.Item("60").Total = .Item("60").Cap3
					End If
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("d_60_SEG_VIDA_CROC_() : " & ex.Message)
		End Try
	End Function
#End Region

#Region "  CLS_VELNENEX_fin.d_71_DEVOLUCION_FONDO_AHORRO_ "
	Function d_71_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADOR, _
										   ByVal mPERIODO As CLS_PERIODO, _
										   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
										   ByVal mACUMULADOS As CLS_COLLECTION_CONCEPTOS)
		Try
			'ISFINIQUITO-S1-2011	dfa+fa empresa-dev
			With mCONCEPTOS
				Dim tot71 As Double
				If .Item("71").Cap1 <> 0 Or .Item("71").Capturado = True Then
					.Item("71").Total = .Item("71").Cap1
				ElseIf .Item("71").Cap2 <> 0 Then
					.Item("71").Total = .Item("71").Cap2
				ElseIf (.Item("71").Cap3) <> 0 Then
					.Item("71").Total = .Item("71").Cap3
				Else

					'ISFINIQUITO-S1-2011	M_EMPRESA = M_EMPRESA + M_EMPRESA
					'ISFINIQUITO-S1-2011	#IF(ISNULL(M_EMPRESA-DEV),0, M_EMPRESA-DEV) 
					'   + (IF(ISNULL(devolucionFA-cta2), 0, devolucionFA-cta2)) 
					'   - (p44+p44-ACUM=M_TRABAJADOR)
					tot71 = mACUMULADOS.Item("42").AcumuladoAnual * 2
					.Item("71").Total = tot71 - mACUMULADOS.Item("71").AcumuladoAnual
					.Item("71").Total -= (mACUMULADOS.Item("44").AcumuladoAnual + mACUMULADOS.Item("44A").AcumuladoAnual)
					.Item("71").Total += .Item("54").Total * 2
					mCONCEPTOS.Item("EX44").Total = .Item("71").Total
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("d_71_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
		End Try
	End Function
#End Region

#Region "  CLS_VELNENEX_fin.c_DAUS_DIAS_AUSENTISMO_ "
	Public Overrides Function c_DAUS_DIAS_AUSENTISMO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
													  ByVal mPERIODO As CLS_PERIODO, _
													  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		'	SALIDAS
		'   Total dias 
		Try
			' Counts this period's absence rows for the worker in the global absence table. Types
			' F, S and P are absences, and types O and R are counted separately. Nothing is done
			' when the worker has no days worked.
			Dim mT As CLS_TRABAJADORc = mTRABAJADOR
			Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim mP As CLS_PERIODO = mPERIODO
			Dim diasAUS As Integer = 0
			Dim diasOAD As Integer = 0

			Dim XPagoPvac As Double

			If mT.DiasTrabajados > 0 Then
				Dim fltr As String
				fltr = "(cve146='" & mT.Clave.Trim & "') " & _
					   "and (fha194>='" & Format(mP.FechaInicial, "dd/MM/yyyy") & _
					   "' and fha194<='" & Format(mP.FechaFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S' or tipo='P')"
				diasAUS = gdtFALTAS.Select(fltr).Length
				fltr = "(cve146='" & mT.Clave.Trim & "') " & _
					   "and (fha194>='" & Format(mP.FechaInicial, "dd/MM/yyyy") & _
					   "' and fha194<='" & Format(mP.FechaFinal, "dd/MM/yyyy") & "') and (tipo='O' or tipo='R')"
				diasOAD = gdtFALTAS.Select(fltr).Length

				' Each absence also takes 0.1666 of a day off DVIG and adds it to DAUS. For
				' example, 3 absences and 1 O/R day remove 0.4998 from DVIG and give a DAUS of
				' 4.4998. This step must run after c_DVIG_DIAS_TRABAJADOR_, which sets DVIG.
				If diasAUS >= 1 Then
					XPagoPvac = diasAUS * 0.1666
					mC.Item("DVIG").Total -= XPagoPvac
					mC.Item("DAUS").Total = diasAUS + diasOAD + XPagoPvac
				Else
					mC.Item("DAUS").Total = diasAUS + diasOAD
				End If
			End If

		Catch ex As Exception
			MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
		End Try
	End Function
#End Region

#Region "  CLS_VELNENEX_fin.c_EXENTOS_INDEMNIZACION_General "
	Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
									  ByVal mPERIODO As CLS_PERIODO, _
									  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			' Indemnity exemptions are delegated entirely to EXENTOS_INDEMNIZACION_G_, with the
			' same arguments.
			EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
		Catch ex As Exception
			MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
		End Try
	End Function
#End Region

#Region "  CLS_VELNENEX_fin.c_TOTA_FINI_NOMINA_EN_EFECTIVO_ "
	Function c_TOTA_FINI_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
											 ByVal mPERIODO As CLS_PERIODO, _
											 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			' Net settlement pay for cash workers: total income minus total deductions, written to
			' FINI. The pay type is compared after trimming and converting to upper case.
			If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
				Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
				mC.Item("FINI").Total = mC.Item("PERC").Total - mC.Item("DEDU").Total
			End If
		Catch ex As Exception
			MessageBox.Show("c_TOTA_FINI_NOMINA_EN_EFECTIVO_ : " & ex.Message)
		End Try
	End Function
#End Region

#Region "  CLS_VELNENEX_fin.c_CHEQ_FINI_NOMINA_ELECTRONICA_ "
	Function c_CHEQ_FINI_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
											 ByVal mPERIODO As CLS_PERIODO, _
											 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			' The same net figure for card or cheque pay types. Any other pay type leaves FINI
			' untouched.
			If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
				Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


				mC.Item("FINI").Total = mC.Item("PERC").Total - mC.Item("DEDU").Total
			End If

		Catch ex As Exception
			MessageBox.Show("c_CHEQ_FINI_NOMINA_ELECTRONICA_ : " & ex.Message)
		End Try
	End Function
#End Region


#Region " fnUltimoAniversario "
	''' <summary>
	''' Builds the hiring day and month in the current year as day/month/year text and parses it. If
	''' that date is not before today, the same date in the previous year is returned instead. A
	''' February 29 hiring date becomes February 28 in years that are not leap years.
	''' </summary>
	Private Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
		'	DESCRIPCION
		'   Dada la referencia de la fecha de ingreso y el ano corriente,
		'   la funcion devuelve el ultimo aniversario en una fecha valida
		'
		'   SALIDAS
		'   La fecha del ultimo aniversario
		Dim zdia As Integer = FechaIngreso.Month
		Dim zmes As Integer = FechaIngreso.Day
		Dim zstr As String
		Dim zdate As Date

		'   Determino fecha del ultimo aniversario con el ano corriente
		If zdia = 2 And zmes = 29 Then ' para el caso de años bisiestos
			' The leap-year check on February 29 avoids building a date that does not exist in a
			' non-leap year.
			If Not Date.IsLeapYear(Date.Now.Year) Then
				zstr = CStr(zmes - 1) & "/" & CStr(zdia) & "/" & Date.Now.Year.ToString
			Else
				zstr = CStr(zmes) & "/" & CStr(zdia) & "/" & Date.Now.Year.ToString
			End If
		Else
			zstr = CStr(zmes) & "/" & CStr(zdia) & "/" & Date.Now.Year.ToString
		End If
		zdate = Convert.ToDateTime(zstr)

		' Only a date strictly before today counts as the last anniversary. An anniversary falling
		' on today's date moves back one year.
		If DateDiff(DateInterval.Day, zdate, Date.Now) > 0 Then
			fnUltimoAniversario = zdate
		Else
			'   Si el calculo resulta una fecha futura
			'   entonces determino el aniversario anterior
			If zdia = 2 And zmes = 29 Then ' para el caso de años bisiestos
				If Not Date.IsLeapYear(Date.Now.Year - 1) Then
					zstr = CStr(zmes - 1) & "/" & CStr(zdia) & "/" & CStr(Date.Now.Year - 1)
				Else
					zstr = CStr(zmes) & "/" & CStr(zdia) & "/" & CStr(Date.Now.Year - 1)
				End If
			Else
				zstr = CStr(zmes) & "/" & CStr(zdia) & "/" & CStr(Date.Now.Year - 1)
			End If
			fnUltimoAniversario = Convert.ToDateTime(zstr)
		End If

	End Function
#End Region

#Region " CLS_VELNENEX_FIN.ProcesarCalculoFiniquito "
	''' <summary>
	''' Runs the settlement in dependency order. Day counts come first because later steps read
	''' DVIG, DVAC, DPEND and DAUS. Income concepts follow, then indemnity exemptions, then the
	''' income totals and PGR1. Deductions come next, with income tax before the rule 86 and 79
	''' taxes and before the tax adjustment. Last, the totals are recomputed so that they include
	''' the deductions.
	''' </summary>
	Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
		ByVal mPERIODO As CLS_PERIODO, _
		ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
		ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
		ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
		ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
		ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO, _
		ByVal LiqPrestamos As Boolean)

		Try
			' DIAS AJORNALADO
			c_DVAC_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			' Must follow c_DVIG_DIAS_TRABAJADOR_, because it subtracts the absence fraction from
			' DVIG.
			c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			c_DINC_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

			'	PERCEPCIONES EN FINIQUITO
			p_01_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, "F")
			p_03_COMISIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_04_CUARTOS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_04A_BINIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_05_DIAS_PENDIENTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
			p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			' 20A and the 20B balance run before p_20B_VACACIONES_, so a captured 20B overrides
			' the balance-based amount and is counted once in PGR1.
			p_20A_VACACIONES_prop_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
			p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
			p_20B_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
			p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_23_OTRAS_PERCEPCIONES_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
			p_32_GRATIFICACION_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
			p_32A_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
			p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

			'	CUMPLE REGLAMENTO 86 
			'	calculo de exenciones de indemnizaciones
			c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

			p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

			'		DEVOLUICIONONES INFORMATIVAS
			p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
			p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
			' Runs after the day counts and after concepts 01 and 20 exist, since the voucher
			' amount and its cap are built from them.
			p_45_VALES_DESPENSA_fin_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
			p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_70_Diferencia_TipoCambio_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

			fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
			p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

			' Income and exemption totals are produced here, before the deductions, because the
			' tax steps read PGR1 and the exempt amounts.
			c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

			c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


			'	DEDUCCIONES EN FINIQUITO

			fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
			' The settlement tax runs first among the tax steps. The rule 86 step needs EX30 and
			' EX21, and d_51B_AJUSTE_ISPT_ follows both special taxes.
			d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
			d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			d_51B_AJUSTE_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			d_52_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
			d_54B_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
			d_54C_FONDO_AHORRO_DICIEMBRE_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
			d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			d_56_CREDITO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			d_57_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
			d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
			d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			d_60_SEG_VIDA_CROC_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			d_60A_SEG_VIDA_CONFI_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			d_61_PAGO_X_CHEQUE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
			d_63_PRESTAMO_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
			d_64_CAJA_DE_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
			d_65_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
			d_65B_GAFETES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			d_65D_LIBROS_INGLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			d_65F_TARJETA_SALUD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			d_66_FUNCIONARIOS_Y_EMPLEADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
			d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
			d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

			'   calculos de PERCEPCIONES YDEDUCCIONES NETAS PAGADAS EN NOMIA
			c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			' PERC is recomputed after the deduction steps, and DEDU is computed from the
			' deduction concepts so the net pay step sees final values.
			c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

			c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

		Catch ex As Exception
			' Unlike the individual steps, the driver rethrows after showing the message, so the
			' caller learns that the settlement run failed.
			MessageBox.Show("CLS_VELNENEX_fin.ProcesarCalculoFiniquito : " & ex.Message)
			Throw
		End Try
	End Sub

#End Region


End Class

End Namespace
