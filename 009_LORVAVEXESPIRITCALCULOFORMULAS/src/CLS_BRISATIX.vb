' Computes per-worker amounts for keyed items in a concepts collection, mostly one method per item
' code, under an I_FORMULARIO implementation. Each method checks the item's Capturado flag. If it
' is set, Total comes from the captured Cap1/Cap2/Cap3 values; otherwise it comes from a companion
' item's Total times the worker's SueldoDiario. Exento is then set to 0 and Gravado to Total. The
' methods share state only through mCONCEPTOS, so call order matters: "02" reads "01".Total,
' "DVIG" and "SEPD", while "01", "02J" and "02K" add into "PGR1". Exceptions are caught and shown
' in a message box, not rethrown.
Imports System
Imports System.Math
Imports System.Windows.Forms
Imports Espirit_INVERT

Partial Public Class CLS_BRISATIX
	Implements I_FORMULARIO
	Private OPERACION As String
	Public Sub New()

	End Sub

#Region "-------- CONCEPTOS DE LAS PERCEPCIONES --------"

	''' <summary>
	''' Fills item "01". With Cap1 = 7 captured and SueldoDiario = 250, Total = 1750 and
	''' "DNOM".Total is overwritten with 7. Uncaptured, the day count comes from "DVIG" or "DNOM"
	''' and may be replaced by a vigencia-based amount. Only modo = "N" enables that vigencia path.
	''' </summary>
	Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String)
		Try

			With mTRABAJADOR
				With mCONCEPTOS
					With mPERIODO
						' A captured "01" takes priority over every automatic source; the Cap
						' fields are tried in order Cap1, then Cap2, and the first nonzero one
						' wins.
						If mCONCEPTOS.Item("01").Capturado Then
							If mCONCEPTOS.Item("01").Cap1 <> 0 Then
								mCONCEPTOS.Item("DNOM").Total = mCONCEPTOS.Item("01").Cap1
								mCONCEPTOS.Item("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("01").Cap1
							ElseIf mCONCEPTOS.Item("01").Cap2 <> 0 Then
								' Cap2 is taken as a ready amount and is not multiplied by
								' SueldoDiario, and "DNOM" is left unchanged in this case.
								mCONCEPTOS.Item("01").Total = mCONCEPTOS.Item("01").Cap2
							Else
								mCONCEPTOS.Item("01").Total = 0
							End If
						Else
							' A captured "DVIG" overrides the PagoVigencia setting and the kardex
							' path. Its Total is used as the day count with no kardex load.
							If mCONCEPTOS.Item("DVIG").Capturado Then
								mCONCEPTOS.Item("01").Cap1 = mCONCEPTOS.Item("DVIG").Total
								mCONCEPTOS.Item("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("01").Cap1
							Else
								' Only the exact string "NO" selects "DNOM". Any other value of
								' the global setting, including empty, selects "DVIG".
								If gPARAMS02.PagoVigencia = "NO" Then
									mCONCEPTOS.Item("01").Cap1 = mCONCEPTOS.Item("DNOM").Total
								Else
									mCONCEPTOS.Item("01").Cap1 = mCONCEPTOS.Item("DVIG").Total
								End If
								' The kardex must be loaded before the vigencia check and the
								' per-period recalculation below, which run on the same worker
								' object.
								mTRABAJADOR.LoadKardexBasico()

								' VB's And evaluates both operands, so
								' GetValidaSueldosVigenciaMovimiento runs even when modo is not
								' "N". The vigencia path is taken only when both conditions are
								' true.
								If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, .TipoNomina.ToString.Trim) And modo = "N" Then

									' This call fills mTRABAJADOR.vig_sueldo_diario, which is then
									' used directly as Total. The Cap1 day count chosen above does
									' not enter that amount.
									mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, .TipoNomina.ToString.Trim)
									mCONCEPTOS.Item("01").Total = mTRABAJADOR.vig_sueldo_diario

								Else
									mCONCEPTOS.Item("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("01").Cap1
								End If

							End If
						End If

						' Exento is always 0 here, so Gravado always equals Total. For example,
						' 1750 gives Gravado 1750.
						mCONCEPTOS.Item("01").Exento = 0
						mCONCEPTOS.Item("01").Gravado = mCONCEPTOS.Item("01").Total - mCONCEPTOS.Item("01").Exento

						' PGR1 accumulates with +=, so calling this method twice without resetting
						' PGR1 adds the "01" amount twice.
						mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("01").Total

					End With
				End With
			End With

		Catch ex As Exception
			' On any failure, such as a missing item key, the message is prefixed with the method
			' name. Values written before the failure stay in the collection.
			MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Fills item "02" only when the period Categoria starts with "S". Other periods leave Total at
	''' 0 and do not touch Exento or Gravado. A captured Cap1 also adds to "DNOM" and overwrites
	''' "SEPD".Total.
	''' </summary>
	Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try

			With mPERIODO
				With mCONCEPTOS.Item("02")
					' Reset first so that non-"S" periods and the all-zero captured case end with
					' Total = 0.
					.Total = 0
					If Mid(mPERIODO.Categoria, 1, 1) = "S" Then
						If .Capturado Then
							If .Cap1 <> 0 Then
								.Total = .Cap1 * mTRABAJADOR.SueldoDiario
								' DNOM is increased, not assigned, so p_01_Sueldo must run first;
								' otherwise its captured-days write would overwrite this addition.
								mCONCEPTOS.Item("DNOM").Total += .Cap1
								mCONCEPTOS.Item("SEPD").Total = .Cap1

							ElseIf .Cap2 <> 0 Then
								.Total = .Cap2
							ElseIf .Cap3 <> 0 Then
								.Total = .Cap3
							Else
								.Total = 0
							End If
						Else
							' The Cap1 recorded here comes from "SEPD" (Cap1 or Total, per
							' PagoVigencia). The Total formulas below use "01".Total or
							' "DVIG".Total instead.
							If gPARAMS02.PagoVigencia = "NO" Then
								.Cap1 = mCONCEPTOS.Item("SEPD").Cap1
							Else
								.Cap1 = mCONCEPTOS.Item("SEPD").Total
							End If
							mTRABAJADOR.LoadKardexBasico()

							If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim) Then
								' When the vigencia check passes, the amount is a fraction of
								' "01".Total, so "01" must already be computed. For example, 1800
								' × 0.1666 = 299.88.
								.Total = mCONCEPTOS.Item("01").Total * 0.1666

							Else
								' Otherwise the amount is one sixth of the daily amount per "DVIG"
								' day. With SueldoDiario 300 and DVIG 6, Total = 300 / 6 × 6 =
								' 300.
								.Total = ((mTRABAJADOR.SueldoDiario) / 6) * mCONCEPTOS.Item("DVIG").Total

							End If

						End If

						mCONCEPTOS.Item("02").Exento = 0
						mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento

					End If

				End With
			End With

		Catch ex As Exception
			MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Same pattern as the other negative-day items. Captured Cap1 writes the day count to "DIASF"
	''' and yields a negative Total. Uncaptured, the count is read back from "DIASF".
	''' </summary>
	Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try

			With mTRABAJADOR
				With mCONCEPTOS.Item("02A")
					If .Capturado Then
						If .Cap1 <> 0 Then
							mCONCEPTOS.Item("DIASF").Total = .Cap1
							' Multiplying by -1 makes the amount negative. For example, 2 days ×
							' 200 gives -400.
							.Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

						ElseIf .Cap2 <> 0 Then
							' Cap2 and Cap3 are stored exactly as typed, without the sign flip
							' applied to Cap1, so they must be entered already negative if a
							' negative Total is wanted.
							.Total = .Cap2
						ElseIf .Cap3 <> 0 Then
							.Total = .Cap3
						Else
							.Total = 0
						End If
					Else
						' The uncaptured branch copies the "DIASF" count into Cap1 so the item
						' shows the days used. A "DIASF" of 0 yields Total 0.
						.Cap1 = mCONCEPTOS.Item("DIASF").Total
						.Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
					End If

					.Exento = 0
					.Gravado = .Total - .Exento

				End With
			End With

		Catch ex As Exception
			MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Same negative-day pattern driven by "DINCAP". For example, 3 days at 150 gives -450.
	''' </summary>
	Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try

			With mTRABAJADOR
				With mCONCEPTOS.Item("02B")
					If .Capturado Then
						If .Cap1 <> 0 Then
							mCONCEPTOS.Item("DINCAP").Total = .Cap1
							.Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

						ElseIf .Cap2 <> 0 Then
							.Total = .Cap2
						ElseIf .Cap3 <> 0 Then
							.Total = .Cap3
						Else
							.Total = 0
						End If
					Else
						.Cap1 = mCONCEPTOS.Item("DINCAP").Total
						.Total = mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
					End If

					.Exento = 0
					.Gravado = .Total - .Exento

				End With
			End With

		Catch ex As Exception
			MessageBox.Show("p_02B_IncapEG : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Same negative-day pattern driven by "DIASM". Captured Cap1 overwrites "DIASM".Total rather
	''' than adding to it.
	''' </summary>
	Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try

			With mTRABAJADOR
				With mCONCEPTOS.Item("02C")
					If .Capturado Then
						If .Cap1 <> 0 Then
							mCONCEPTOS.Item("DIASM").Total = .Cap1
							.Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

						ElseIf .Cap2 <> 0 Then
							.Total = .Cap2
						ElseIf .Cap3 <> 0 Then
							.Total = .Cap3
						Else
							.Total = 0
						End If
					Else
						.Cap1 = mCONCEPTOS.Item("DIASM").Total
						.Total = mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
					End If

					.Exento = 0
					.Gravado = .Total - .Exento

				End With
			End With

		Catch ex As Exception
			MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Same negative-day pattern driven by "DIAST".
	''' </summary>
	Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try

			With mTRABAJADOR
				With mCONCEPTOS.Item("02D")
					If .Capturado Then
						If .Cap1 <> 0 Then
							mCONCEPTOS.Item("DIAST").Total = .Cap1
							.Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

						ElseIf .Cap2 <> 0 Then
							.Total = .Cap2
						ElseIf .Cap3 <> 0 Then
							.Total = .Cap3
						Else
							.Total = 0
						End If
					Else
						.Cap1 = mCONCEPTOS.Item("DIAST").Total
						.Total = mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
					End If

					.Exento = 0
					.Gravado = .Total - .Exento

				End With
			End With

		Catch ex As Exception
			MessageBox.Show("p_02D_IncapRT : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Same negative-day pattern driven by "DIASO".
	''' </summary>
	Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try

			With mTRABAJADOR
				With mCONCEPTOS.Item("02E")
					If .Capturado Then
						If .Cap1 <> 0 Then
							mCONCEPTOS.Item("DIASO").Total = .Cap1
							.Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

						ElseIf .Cap2 <> 0 Then
							.Total = .Cap2
						ElseIf .Cap3 <> 0 Then
							.Total = .Cap3
						Else
							.Total = 0
						End If
					Else
						.Cap1 = mCONCEPTOS.Item("DIASO").Total
						.Total = mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
					End If

					.Exento = 0
					.Gravado = .Total - .Exento

				End With
			End With

		Catch ex As Exception
			MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Same negative-day pattern driven by "DIASP".
	''' </summary>
	Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try

			With mTRABAJADOR
				With mCONCEPTOS.Item("02F")
					If .Capturado Then
						If .Cap1 <> 0 Then
							mCONCEPTOS.Item("DIASP").Total = .Cap1
							.Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

						ElseIf .Cap2 <> 0 Then
							.Total = .Cap2
						ElseIf .Cap3 <> 0 Then
							.Total = .Cap3
						Else
							.Total = 0
						End If
					Else
						.Cap1 = mCONCEPTOS.Item("DIASP").Total
						.Total = mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
					End If

					.Exento = 0
					.Gravado = .Total - .Exento

				End With
			End With

		Catch ex As Exception
			MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Same negative-day pattern driven by "DIASR". The count is multiplied by the full
	''' SueldoDiario with no fractional factor.
	''' </summary>
	Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try

			With mTRABAJADOR
				With mCONCEPTOS.Item("02G")
					If .Capturado Then
						If .Cap1 <> 0 Then
							mCONCEPTOS.Item("DIASR").Total = .Cap1
							.Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

						ElseIf .Cap2 <> 0 Then
							.Total = .Cap2
						ElseIf .Cap3 <> 0 Then
							.Total = .Cap3
						Else
							.Total = 0
						End If
					Else
						.Cap1 = mCONCEPTOS.Item("DIASR").Total
						.Total = mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
					End If

					.Exento = 0
					.Gravado = .Total - .Exento

				End With
			End With

		Catch ex As Exception
			MessageBox.Show("p_02G_Retardos : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Same negative-day pattern driven by "DIASS".
	''' </summary>
	Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try

			With mTRABAJADOR
				With mCONCEPTOS.Item("02H")
					If .Capturado Then
						If .Cap1 <> 0 Then
							mCONCEPTOS.Item("DIASS").Total = .Cap1
							.Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

						ElseIf .Cap2 <> 0 Then
							.Total = .Cap2
						ElseIf .Cap3 <> 0 Then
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
			End With

		Catch ex As Exception
			MessageBox.Show("p_02H_Suspendido : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Unlike the items above, this one keeps the sign positive. For example, 2 "DIASC" days at 200
	''' gives +400.
	''' </summary>
	Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try

			With mTRABAJADOR
				With mCONCEPTOS.Item("02I")
					If .Capturado Then
						If .Cap1 <> 0 Then
							mCONCEPTOS.Item("DIASC").Total = .Cap1
							.Total = .Cap1 * mTRABAJADOR.SueldoDiario

						ElseIf .Cap2 <> 0 Then
							.Total = .Cap2
						ElseIf .Cap3 <> 0 Then
							.Total = .Cap3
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
			End With

		Catch ex As Exception
			MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Positive-day pattern for "02J" driven by "DIASX". It does not add to PGR1, unlike
	''' p_02J_DESCANSO_X_VAC, which also writes "02J".
	''' </summary>
	Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try

			With mTRABAJADOR
				With mCONCEPTOS.Item("02J")
					If .Capturado Then
						If .Cap1 <> 0 Then
							mCONCEPTOS.Item("DIASX").Total = .Cap1
							.Total = .Cap1 * mTRABAJADOR.SueldoDiario

						ElseIf .Cap2 <> 0 Then
							.Total = .Cap2
						ElseIf .Cap3 <> 0 Then
							.Total = .Cap3
						Else
							.Total = 0
						End If
					Else
						.Cap1 = mCONCEPTOS.Item("DIASX").Total
						.Total = mCONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario
					End If

					.Exento = 0
					.Gravado = .Total - .Exento

				End With
			End With

		Catch ex As Exception
			MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Second writer of "02J". When captured, Cap1 is the amount itself, not a day count. The
	''' result is added into PGR1, so running both "02J" methods leaves "02J" as set by whichever
	''' ran last.
	''' </summary>
	Public Function p_02J_DESCANSO_X_VAC(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try

			With mCONCEPTOS
				With mTRABAJADOR
					If mCONCEPTOS.Item("02J").Capturado Then
						mCONCEPTOS.Item("02J").Total = mCONCEPTOS.Item("02J").Cap1
					Else
						mCONCEPTOS.Item("02J").Cap1 = mCONCEPTOS.Item("DIASX").Total
						mCONCEPTOS.Item("02J").Total = mCONCEPTOS.Item("DIASX").Total * .SueldoDiario
					End If
					mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("02J").Total
					mCONCEPTOS.Item("02J").Exento = 0
					mCONCEPTOS.Item("02J").Gravado = mCONCEPTOS.Item("02J").Total - mCONCEPTOS.Item("02J").Exento
				End With
			End With

		Catch ex As Exception
			MessageBox.Show("p_02J_DESCANSO_X_VAC : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Only a captured "02K" changes Total, and Cap1 is taken as the amount. When uncaptured,
	''' whatever Total already holds is still added to PGR1.
	''' </summary>
	Public Function P_02K_PERMISOS_AL_50(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try

			With mCONCEPTOS

				If .Item("02K").Capturado Then

					.Item("02K").Total = .Item("02K").Cap1

				End If

				.Item("PGR1").Total += .Item("02K").Total

				.Item("02K").Exento = 0
				.Item("02K").Gravado = .Item("02K").Total - .Item("02K").Exento

			End With

		Catch ex As Exception
			MessageBox.Show("P_02K_PERMISOS_AL_50 : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Same negative-day pattern driven by "DIASJ".
	''' </summary>
	Public Function p_02L_FaltaJust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try

			With mTRABAJADOR
				With mCONCEPTOS.Item("02L")
					If .Capturado Then
						If .Cap1 <> 0 Then
							mCONCEPTOS.Item("DIASJ").Total = .Cap1
							.Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

						ElseIf .Cap2 <> 0 Then
							.Total = .Cap2
						ElseIf .Cap3 <> 0 Then
							.Total = .Cap3
						Else
							.Total = 0
						End If
					Else
						.Cap1 = mCONCEPTOS.Item("DIASJ").Total
						.Total = mCONCEPTOS.Item("DIASJ").Total * mTRABAJADOR.SueldoDiario * -1
					End If

					.Exento = 0
					.Gravado = .Total - .Exento

				End With
			End With

		Catch ex As Exception
			MessageBox.Show("p_02L_FaltaJust : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Same negative-day pattern driven by "DIASU".
	''' </summary>
	Public Function p_02U_PermisoSinGoceApoyo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try

			With mTRABAJADOR
				With mCONCEPTOS.Item("02U")
					If .Capturado Then
						If .Cap1 <> 0 Then
							mCONCEPTOS.Item("DIASU").Total = .Cap1
							.Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

						ElseIf .Cap2 <> 0 Then
							.Total = .Cap2
						ElseIf .Cap3 <> 0 Then
							.Total = .Cap3
						Else
							.Total = 0
						End If
					Else
						.Cap1 = mCONCEPTOS.Item("DIASU").Total
						.Total = mCONCEPTOS.Item("DIASU").Total * mTRABAJADOR.SueldoDiario * -1
					End If

					.Exento = 0
					.Gravado = .Total - .Exento

				End With
			End With

		Catch ex As Exception
			MessageBox.Show("p_02U_PermisoSinGoceApoyo : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Positive-day pattern driven by "DIASZ". For example, 1 day at 320 gives +320.
	''' </summary>
	Public Function p_02Z_PermisoConGoceContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try

			With mTRABAJADOR
				With mCONCEPTOS.Item("02Z")
					If .Capturado Then
						If .Cap1 <> 0 Then
							mCONCEPTOS.Item("DIASZ").Total = .Cap1
							.Total = .Cap1 * mTRABAJADOR.SueldoDiario

						ElseIf .Cap2 <> 0 Then
							.Total = .Cap2
						ElseIf .Cap3 <> 0 Then
							.Total = .Cap3
						Else
							.Total = 0
						End If
					Else
						.Cap1 = mCONCEPTOS.Item("DIASZ").Total
						.Total = mCONCEPTOS.Item("DIASZ").Total * mTRABAJADOR.SueldoDiario
					End If

					.Exento = 0
					.Gravado = .Total - .Exento

				End With
			End With

		Catch ex As Exception
			MessageBox.Show("p_02Z_PermisoConGoceContingencia : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' There is no companion day item and no Cap3 branch. When "02M" is not captured, Total keeps
	''' its prior value, and only Exento and Gravado are recomputed from it.
	''' </summary>
	Public Function p_02M_DiasPagadosMas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try

			With mCONCEPTOS
				With .Item("02M")
					If .Capturado Then
						If .Cap1 <> 0 Then
							' The captured day count is turned into a negative amount. For
							' example, 1 day at 250 gives -250. Cap2, if used instead, is kept as
							' typed.
							.Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
						ElseIf .Cap2 <> 0 Then
							.Total = .Cap2
						Else
							.Total = 0
						End If
					End If
					.Exento = 0
					.Gravado = .Total - .Exento
				End With
			End With

		Catch ex As Exception
			MessageBox.Show("p_02M_DiasPagadosMas : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' When captured, Cap1 is the amount itself and Cap2/Cap3 are ignored. Uncaptured, the "DPXP"
	''' day count times SueldoDiario gives a positive Total.
	''' </summary>
	Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			With mCONCEPTOS
				With .Item("02P")
					If .Capturado Then
						If .Cap1 <> 0 Then
							.Total = .Cap1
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
			End With
		Catch ex As Exception
			MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
		End Try
	End Function

#End Region

End Class
