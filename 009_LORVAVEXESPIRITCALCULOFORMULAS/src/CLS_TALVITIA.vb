' Payroll formula routines that compute each earning or deduction concept for one worker and
' period by updating entries of mCONCEPTOS, which are keyed by concept code. Each routine picks
' one of two paths: a captured entry (Cap1 as days times SueldoDiario, otherwise Cap2 as a direct
' amount) or a computed one read from helper day-count concepts such as DVIG, SEPD or DIASF, which
' must already hold their values. Order matters for shared entries: p_01_Sueldo assigns DNOM when
' captured, and p_02_SeptimoDia then adds to it. Each routine ends by setting Exento and Gravado,
' and shows any exception in a message box instead of raising it. None has a Return statement, so
' each returns Nothing.
#Region " Imports "

Imports LORVAVEX.ESPIRIT.CALCULO.NOMINA
Imports System.Math
Imports LORVAVEX.ESPIRIT.CALCULO.FUNCTIONS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.EXC.EXP.NOMINA
Imports LORVAVEX.ESPIRIT.MODELO
Imports LORVAVEX.ESPIRIT.MODELO.Clases
Imports LORVAVEX.ESPIRIT.MODELO.Clases.Personal
#End Region

Partial Public Class CLS_TALVITIA
	Implements I_FORMULARIO

	Private OPERACION As String

	''' <summary>
	''' Salary concept "01". When captured, Cap1 is a day count and Cap2 a direct amount. Otherwise
	''' the day count comes from DVIG and the worker's kardex decides between the vigencia amount
	''' and days times the daily salary.
	''' </summary>
	Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String) As Object
		Try
			With mCONCEPTOS
				If (.Item("01").Capturado) Then
					' Captured days overwrite DNOM rather than adding to it, so this must run
					' before p_02_SeptimoDia, which adds its own days to DNOM.
					If (.Item("01").Cap1 <> 0) Then
						.Item("DNOM").Total = .Item("01").Cap1
						.Item("01").Total = .Item("01").Cap1 * mTRABAJADOR.SueldoDiario
					ElseIf (.Item("01").Cap2 <> 0) Then
						.Item("01").Total = .Item("01").Cap2
					Else
						.Item("01").Total = 0
					End If
				Else
					' Both branches take the day count from DVIG's Total, whatever PagoVigencia
					' holds.
					If (gPARAMS02.PagoVigencia = "NO") Then
						.Item("01").Cap1 = .Item("DVIG").Total
					Else
						.Item("01").Cap1 = .Item("DVIG").Total
					End If
					' The kardex is loaded before the validity check below, which works on the
					' worker's movement data.
					mTRABAJADOR.LoadKardexBasico()
					' The plain And means the validity check runs even when modo is not "N". The
					' vigencia path is taken only when both the check passes and modo is "N".
					If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim) And modo = "N" Then
						mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString().Trim)
						' Here Total is vig_sueldo_diario as left by the preceding call, used
						' directly and not multiplied by Cap1.
						.Item("01").Total = mTRABAJADOR.vig_sueldo_diario
					Else
						' Example: Cap1 = 7 days and SueldoDiario = 250.00 give Total = 1750.00.
						.Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
					End If
				End If

				' Salary is fully taxable, so Gravado equals Total.
				.Item("01").Exento = 0
				.Item("01").Gravado = .Item("01").Total - .Item("01").Exento

			End With

		Catch ex As Exception
			' The error is only displayed. Any concept fields already changed before the failure
			' keep their new values.
			MessageBox.Show("p_01_SUELDO_ : " + ex.Message)
		End Try
	End Function

	''' <summary>
	''' PAGO DEL SEPTIMO DIA
	''' </summary>
	''' <param name="mTRABAJADOR"></param>
	''' <param name="mPERIODO"></param>
	''' <param name="mCONCEPTOS"></param>
	''' <param name="mANUALES"></param>
	''' <param name="mSALDOS"></param>
	''' <param name="mTIEMPoEXTRA"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
		Try
			' Seventh-day concept "02". Captured days are added to DNOM and stored in SEPD.
			' Otherwise the days are read back from SEPD.
			With mCONCEPTOS.Item("02")
				If (.Capturado) Then
					If (.Cap1 <> 0) Then
						.Total = .Cap1 * mTRABAJADOR.SueldoDiario
						' The += relies on p_01_Sueldo having assigned DNOM earlier in the same
						' run.
						mCONCEPTOS.Item("DNOM").Total += .Cap1
						mCONCEPTOS.Item("SEPD").Total = .Cap1
					ElseIf (.Cap2 <> 0) Then
						.Total = .Cap2
					Else
						.Total = 0
					End If
				Else
					' With PagoVigencia "NO" the day count is SEPD's captured Cap1. For any other
					' value it is SEPD's Total.
					If (gPARAMS02.PagoVigencia = "NO") Then
						.Cap1 = mCONCEPTOS.Item("SEPD").Cap1
					Else
						.Cap1 = mCONCEPTOS.Item("SEPD").Total
					End If
					' Example: 1 day at 250.00 gives 250.00.
					.Total = .Cap1 * mTRABAJADOR.SueldoDiario

				End If

				mCONCEPTOS.Item("02").Exento = 0
				mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_02_SeptimoDia : " + ex.Message)
		End Try
	End Function

	Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
		Try
			' Unjustified-absence deduction. It uses the same rules as the other deduction
			' routines below, each with its own day-count helper concept. A captured Cap1 is
			' stored as days in DIASF, and the amount is always stored as negative.
			With mCONCEPTOS.Item("02A")
				If (.Capturado) Then
					If (.Cap1 <> 0) Then
						mCONCEPTOS.Item("DIASF").Total = .Cap1
						.Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
					ElseIf (.Cap2 <> 0) Then
						.Total = .Cap2
					Else
						.Total = 0
					End If
					' Only a positive Cap2 can reach here with a positive Total, so a Cap2 of 500
					' becomes -500. A Cap1 amount is already negative.
					If .Total > 0 Then .Total = .Total * -1
				Else
					' Example: DIASF.Total = 2 and SueldoDiario = 300 give Cap1 = 2 and Total =
					' -600.
					.Cap1 = mCONCEPTOS.Item("DIASF").Total
					.Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
				End If
				.Exento = 0
				.Gravado = .Total - .Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_02A_FaltaInjust : " + ex.Message)
		End Try
	End Function

	Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
		Try
			' Deduction for incapacity. Day counts go through DINCAP, with the sign rule of
			' p_02A_FaltaInjust.
			With mCONCEPTOS.Item("02B")
				If (.Capturado) Then
					If (.Cap1 <> 0) Then
						mCONCEPTOS.Item("DINCAP").Total = .Cap1
						.Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
					ElseIf (.Cap2 <> 0) Then
						.Total = .Cap2
					Else
						.Total = 0
					End If
					If .Total > 0 Then .Total = .Total * -1
				Else
					.Cap1 = mCONCEPTOS.Item("DINCAP").Total
					.Total = mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
				End If
				.Exento = 0
				.Gravado = .Total - .Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_02B_IncapEG : " + ex.Message)
		End Try
	End Function

	Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
		Try
			' Deduction for maternity incapacity. Day counts go through DIASM.
			With mCONCEPTOS.Item("02C")
				If (.Capturado) Then
					If (.Cap1 <> 0) Then
						mCONCEPTOS.Item("DIASM").Total = .Cap1
						.Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
					ElseIf (.Cap2 <> 0) Then
						.Total = .Cap2
					Else
						.Total = 0
					End If
					If .Total > 0 Then .Total = .Total * -1
				Else
					.Cap1 = mCONCEPTOS.Item("DIASM").Total
					.Total = mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
				End If
				.Exento = 0
				.Gravado = .Total - .Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_02C_IncapMaternidad : " + ex.Message)
		End Try
	End Function

	Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
		Try
			' Deduction for work-risk incapacity. Day counts go through DIAST.
			With mCONCEPTOS.Item("02D")
				If (.Capturado) Then
					If (.Cap1 <> 0) Then
						mCONCEPTOS.Item("DIAST").Total = .Cap1
						.Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
					ElseIf (.Cap2 <> 0) Then
						.Total = .Cap2
					Else
						.Total = 0
					End If
					If .Total > 0 Then .Total = .Total * -1
				Else
					.Cap1 = mCONCEPTOS.Item("DIAST").Total
					.Total = mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
				End If
				.Exento = 0
				.Gravado = .Total - .Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_02D_IncapRT : " + ex.Message)
		End Try
	End Function

	Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
		Try
			' Deduction for the solidarity permit. Day counts go through DIASO.
			With mCONCEPTOS.Item("02E")
				If (.Capturado) Then
					If (.Cap1 <> 0) Then
						mCONCEPTOS.Item("DIASO").Total = .Cap1
						.Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
					ElseIf (.Cap2 <> 0) Then
						.Total = .Cap2
					Else
						.Total = 0
					End If
					If .Total > 0 Then .Total = .Total * -1
				Else
					.Cap1 = mCONCEPTOS.Item("DIASO").Total
					.Total = mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
				End If

				.Exento = 0
				.Gravado = .Total - .Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_02E_PermisoSolidario : " + ex.Message)
		End Try
	End Function

	Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
		Try
			' Deduction for unpaid permission. Day counts go through DIASP.
			With mCONCEPTOS.Item("02F")
				If (.Capturado) Then
					If (.Cap1 <> 0) Then
						mCONCEPTOS.Item("DIASP").Total = .Cap1
						.Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
					ElseIf (.Cap2 <> 0) Then
						.Total = .Cap2
					Else
						.Total = 0
					End If
					If .Total > 0 Then .Total = .Total * -1
				Else
					.Cap1 = mCONCEPTOS.Item("DIASP").Total
					.Total = mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
				End If
				.Exento = 0
				.Gravado = .Total - .Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_02F_PermisoSSueldo : " + ex.Message)
		End Try
	End Function

	Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
		Try
			' Deduction for tardiness. DIASR holds the count that is multiplied by the daily
			' salary.
			With mCONCEPTOS.Item("02G")
				If (.Capturado) Then
					If (.Cap1 <> 0) Then
						mCONCEPTOS.Item("DIASR").Total = .Cap1
						.Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
					ElseIf (.Cap2 <> 0) Then
						.Total = .Cap2
					Else
						.Total = 0
					End If
					If .Total > 0 Then .Total = .Total * -1
				Else
					.Cap1 = mCONCEPTOS.Item("DIASR").Total
					.Total = mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
				End If
				.Exento = 0
				.Gravado = .Total - .Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_02G_Retardos : " + ex.Message)
		End Try
	End Function

	Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
		Try
			' Suspension deduction. It also accepts Cap3 as a direct amount when Cap1 and Cap2 are
			' zero.
			With mCONCEPTOS.Item("02H")
				If (.Capturado) Then
					If (.Cap1 <> 0) Then
						mCONCEPTOS.Item("DIASS").Total = .Cap1
						.Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
					ElseIf (.Cap2 <> 0) Then
						.Total = .Cap2
					ElseIf (.Cap3 <> 0) Then
						.Total = .Cap3
					Else
						.Total = 0
					End If
				Else
					.Cap1 = mCONCEPTOS.Item("DIASS").Total
					.Total = mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
				End If
				.Exento = 0
				.Gravado = .Total - .Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_02H_Suspendido : " + ex.Message)
		End Try
	End Function

	Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
		Try
			' Paid permission. Amounts stay positive, with days shared through DIASC.
			With mCONCEPTOS.Item("02I")
				If (.Capturado) Then
					If (.Cap1 <> 0) Then
						mCONCEPTOS.Item("DIASC").Total = .Cap1
						.Total = .Cap1 * mTRABAJADOR.SueldoDiario
					ElseIf (.Cap2 <> 0) Then
						.Total = .Cap2
					Else
						.Total = 0
					End If
				Else
					.Cap1 = mCONCEPTOS.Item("DIASC").Total
					.Total = mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario
				End If
				.Exento = 0
				.Gravado = .Total - .Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_02I_PermisoCSueldo : " + ex.Message)
		End Try
	End Function

	Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
		Try
			' Paternity permission. It is paid positively, with days shared through DPXP.
			With mCONCEPTOS.Item("02P")
				If (.Capturado) Then
					If (.Cap1 <> 0) Then
						mCONCEPTOS.Item("DPXP").Total = .Cap1
						.Total = .Cap1 * mTRABAJADOR.SueldoDiario
					ElseIf (.Cap2 <> 0) Then
						.Total = .Cap2
					Else
						.Total = 0
					End If
				Else
					.Cap1 = mCONCEPTOS.Item("DPXP").Total
					.Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
				End If
				.Exento = 0
				.Gravado = .Total - .Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_02P_PermisoPaternidad : " + ex.Message)
		End Try
	End Function
#Region "FALTAS"


#End Region


	Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
		Try

			With mCONCEPTOS
				' When not captured, Total keeps whatever value it already had, and only the tax
				' split is recomputed.
				If (.Item("03").Capturado) Then
					.Item("03").Total = .Item("03").Cap1
				End If
				.Item("03").Exento = 0
				.Item("03").Gravado = .Item("03").Total - .Item("03").Exento
			End With

		Catch ex As Exception
			MessageBox.Show("p_03_COMISIONES_ : " + ex.Message)
		End Try
	End Function

	Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
		Dim dt As New DataTable
		Try
			With mCONCEPTOS
				Dim row As DataRow
				Dim dTotal As Double = 0
				Dim iCuartosExtras As Integer = 0
				' Total is reset so that a missing result table leaves it at zero rather than at a
				' stale value.
				.Item("04").Total = 0
				If (.Item("04").Capturado) Then
					If (.Item("04").Cap1 <> 0) Then
						' Cap1 is a count of quarter-hours priced at the parameter rate
						' gPARAMS02.CuartosExtras. Example: 8 × 35.00 = 280.00.
						.Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
					ElseIf (.Item("04").Cap2 <> 0) Then
						.Item("04").Total = .Item("04").Cap2
					Else
						.Item("04").Total = 0
					End If
				Else
					' The calculation helper returns a table of cost and quarter-hour totals for
					' the worker between the period's start and end dates.
					dt = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, mPERIODO.FechaInicial, mPERIODO.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)
					If dt IsNot Nothing Then
						' Only the first row is read. With zero rows, both Cap1 and Total become 0
						' through the local defaults.
						If dt.Rows.Count > 0 Then
							row = dt.Rows(0)

							' Null columns are treated as 0. IIf evaluates both branches, but the
							' fallback branch is a constant.
							dTotal = CDbl(IIf(Not IsDBNull(row.Item("COSTO_TOTAL")), row.Item("COSTO_TOTAL"), 0))
							iCuartosExtras = CInt(IIf(Not IsDBNull(row.Item("TOTAL_CUARTOS")), row.Item("TOTAL_CUARTOS"), 0))

						End If
						' These assignments happen only when a table came back. If it is Nothing,
						' Cap1 keeps its previous value.
						.Item("04").Cap1 = iCuartosExtras
						.Item("04").Total = dTotal
					End If

				End If
				.Item("04").Exento = 0
				.Item("04").Gravado = .Item("04").Total - .Item("04").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " + ex.Message)
		End Try
	End Function

	Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
		Try
			With mCONCEPTOS
				' Both totals start at zero, so any branch that assigns nothing yields a zero
				' concept.
				.Item("DPEND").Total = 0
				.Item("05").Total = 0
				' A captured DPEND takes precedence over a captured "05". If DPEND is captured
				' with Cap1 = 0, both stay zero.
				If (.Item("DPEND").Capturado) Then
					If (.Item("DPEND").Cap1 <> 0) Then
						.Item("DPEND").Total = .Item("DPEND").Cap1
						.Item("05").Cap1 = .Item("DPEND").Total
						.Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
					End If
				ElseIf (.Item("05").Capturado) Then
					If (.Item("05").Cap1 <> 0) Then
						.Item("05").Total = .Item("05").Cap1
					End If
				Else
					' Pending days are computed only when the worker had no perceptions last
					' period and their last movement is "A" or "R", dated within the previous
					' period's range.
					If (mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") AndAlso (mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt)) Then
						' Example: a movement on the 10th and a period starting on the 16th give 6
						' days, which at 250.00 pays 1500.00.
						.Item("DPEND").Total = DateAndTime.DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
						' A movement dated after the period start would yield negative days, so
						' those are clamped to zero.
						If (.Item("DPEND").Total < 0) Then .Item("DPEND").Total = 0
						.Item("05").Cap1 = .Item("DPEND").Total
						.Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
					End If
				End If
				.Item("05").Exento = 0
				.Item("05").Gravado = .Item("05").Total - .Item("05").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_05_DIAS_PENDIENTES_ : " + ex.Message)
		End Try
	End Function

	Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
		Try
			With mCONCEPTOS
				If (.Item("06").Capturado) Then
					.Item("06").Total = .Item("06").Cap1
				End If
				' This concept is treated as fully exempt, the reverse of the other concepts, so
				' Gravado is always 0.
				.Item("06").Exento = .Item("06").Total
				.Item("06").Gravado = 0
			End With
		Catch ex As Exception
			MessageBox.Show("p_06_RembolsoInfonavit : " + ex.Message)
		End Try
	End Function


End Class
