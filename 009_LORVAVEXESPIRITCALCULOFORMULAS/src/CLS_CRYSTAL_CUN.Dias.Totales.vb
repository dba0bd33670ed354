' Counts a worker's days of incapacity, absence, leave, rest and vacation within a pay period,
' then derives the payroll days and the social-welfare exemption from those counts. Every counting
' method follows one path: honour a captured value, pick a date window from global parameters,
' move its start to the worker's last movement date, count matching rows in a global DataTable,
' cap the count, and store it in the shared concept collection by code. c_DAUS and c_DNOM add up
' what the counting methods stored, and c_49 reads DNOM, so they see current figures only after
' those have run on the same collection. Any exception is shown in a message box and swallowed, so
' the concepts keep whatever values they had reached.
Imports LORVAVEX.INVERT.NOMINA.CALCULO_CONCEPTOS


Partial Public Class CLS_CRYSTAL_CUN
	Implements I_FORMULARIO

	''' <summary>
	''' Counts rows in gdtINCAPACIDADES with tipo 'I' and clasificacion 'T' for this worker inside
	''' the window, then caps the count by period and worker category. Example: 8 rows in a period
	''' whose category starts with "S" stores 6.
	''' </summary>
	Public Overridable Function c_DIAST_DiasIncapacidadRT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim mTRAB = mTRABAJADOR
			Dim mCONCEPTO = mCONCEPTOS
			Dim pPeriodoActual = mPERIODO
			Dim mExpresionDiasIncapacidadesRT As String
			Dim mFaltaCorte As DateTime
			Dim mFaltaAlFinal As DateTime
			Dim mValor As Integer = 0

			' A captured concept wins: Total takes the typed Cap1 and nothing is counted. This
			' check comes before the PagoVigencia test, so captured values apply in every mode.
			If mCONCEPTO("DIAST").Capturado Then
				mCONCEPTO("DIAST").Total = mCONCEPTO("DIAST").Cap1
				Return Nothing
			End If

			' With PagoVigencia set to anything other than "NO", the method leaves both Cap1 and
			' Total as they were.
			If gPARAMS02.PagoVigencia <> "NO" Then
				Return Nothing
			End If
			' "A" uses the period's cut dates; any other value, empty included, uses the period's
			' own start and end dates.
			If gPARAMS02.TipoCorteIncapacidades = "A" Then
				mFaltaCorte = pPeriodoActual.FechaCorteInicial
				mFaltaAlFinal = pPeriodoActual.FechaCorteFinal
			Else
				mFaltaCorte = pPeriodoActual.FechaInicial
				mFaltaAlFinal = pPeriodoActual.FechaFinal
			End If

			' Both bounds are inclusive. Example: window 01/03–15/03 with FechaUltimoMov 10/03
			' counts from 10/03. A movement date outside the window leaves the start unchanged.
			If mTRAB.FechaUltimoMov >= mFaltaCorte And mTRAB.FechaUltimoMov <= mFaltaAlFinal Then
				mFaltaCorte = mTRAB.FechaUltimoMov
			End If

			' Each matching row counts as one day, so two rows for the same date count twice.
			mExpresionDiasIncapacidadesRT = "(CLAVE_TRABAJADOR='" & mTRAB.Clave.Trim & "') and " &
											 "(FECHA>='" & Format(mFaltaCorte, "dd/MM/yyyy") & "' and " &
											  "FECHA<='" & Format(mFaltaAlFinal, "dd/MM/yyyy") & "') and " &
											  "(tipo ='I') and (clasificacion = 'T')"
			mValor = gdtINCAPACIDADES.Select(mExpresionDiasIncapacidadesRT).Length
			' Mid(...,1,1) takes the first character of Categoria. Only periods starting with "S"
			' are held to 6 days here.
			If Mid(pPeriodoActual.Categoria, 1, 1) = "S" And mValor > 6 Then
				mValor = 6
			End If
			' The 15-day cap needs all three conditions: a category starting with "Q", a worker
			' CategoriaFactor of "C", and PagoConfianza on. Example: 18 rows under those
			' conditions store 15; the same 18 for another CategoriaFactor stay 18.
			If Mid(pPeriodoActual.Categoria, 1, 1) = "Q" And mTRAB.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And mValor > 15 Then
				mValor = 15
			End If

			' Cap1 is filled as well as Total because c_DAUS adds up Cap1 values.
			mCONCEPTO("DIAST").Cap1 = mValor
			mCONCEPTO("DIAST").Total = mValor

		Catch ex As System.Exception
			MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Counts rows in gdtFALTAS with tipo 'O'. The window comes from TipoCorteAusentismo, not the
	''' incapacity setting.
	''' </summary>
	Public Overridable Function c_DIASO_DiasPermisoSolidario(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim mTRAB = mTRABAJADOR
			Dim mCONCEPTO = mCONCEPTOS
			Dim pPeriodoActual = mPERIODO
			Dim mExpresionDiasPermisoSolidario As String
			Dim mFaltaCorte As DateTime
			Dim mFaltaAlFinal As DateTime
			Dim mValor As Integer = 0

			If mCONCEPTO("DIASO").Capturado Then
				mCONCEPTO("DIASO").Total = mCONCEPTO("DIASO").Cap1
				Return Nothing
			End If

			If gPARAMS02.PagoVigencia <> "NO" Then
				Return Nothing
			End If
			If gPARAMS02.TipoCorteAusentismo = "A" Then
				mFaltaCorte = pPeriodoActual.FechaCorteInicial
				mFaltaAlFinal = pPeriodoActual.FechaCorteFinal
			Else
				mFaltaCorte = pPeriodoActual.FechaInicial
				mFaltaAlFinal = pPeriodoActual.FechaFinal
			End If

			If mTRAB.FechaUltimoMov >= mFaltaCorte And mTRAB.FechaUltimoMov <= mFaltaAlFinal Then
				mFaltaCorte = mTRAB.FechaUltimoMov
			End If

			' gdtFALTAS uses cve146 for the worker key and fha194 for the date, where the
			' incapacity and vacation tables use CLAVE_TRABAJADOR and FECHA.
			mExpresionDiasPermisoSolidario = "(cve146='" + mTRAB.Clave.Trim + "') and " +
										   "(fha194>='" + Format(mFaltaCorte, "dd/MM/yyyy") + "' and " +
											"fha194<='" + Format(mFaltaAlFinal, "dd/MM/yyyy") + "') and (tipo ='O')"

			mValor = gdtFALTAS.Select(mExpresionDiasPermisoSolidario).Length
			' The 6-day cap depends on the worker's payroll type ("1" after trimming), not on the
			' period category as in c_DIAST. Example: 9 rows for type "1" store 6.
			If mTRAB.ClaveTipoNomina.Trim = "1" And mValor > 6 Then
				mValor = 6
			End If

			mCONCEPTO("DIASO").Cap1 = mValor
			mCONCEPTO("DIASO").Total = mValor

		Catch ex As System.Exception
			MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Same steps as c_DIASO, counting gdtFALTAS rows with tipo 'P' into DIASP.
	''' </summary>
	Public Overridable Function c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim mTRAB = mTRABAJADOR
			Dim mCONCEPTO = mCONCEPTOS
			Dim pPeriodoActual = mPERIODO
			Dim mExpresionDiasPermisoSinSueldo As String
			Dim mFaltaCorte As DateTime
			Dim mFaltaAlFinal As DateTime
			Dim mValor As Integer = 0

			If mCONCEPTO("DIASP").Capturado Then
				mCONCEPTO("DIASP").Total = mCONCEPTO("DIASP").Cap1
				Return Nothing
			End If

			If gPARAMS02.PagoVigencia <> "NO" Then
				Return Nothing
			End If
			If gPARAMS02.TipoCorteAusentismo = "A" Then
				mFaltaCorte = pPeriodoActual.FechaCorteInicial
				mFaltaAlFinal = pPeriodoActual.FechaCorteFinal
			Else
				mFaltaCorte = pPeriodoActual.FechaInicial
				mFaltaAlFinal = pPeriodoActual.FechaFinal
			End If

			If mTRAB.FechaUltimoMov >= mFaltaCorte And mTRAB.FechaUltimoMov <= mFaltaAlFinal Then
				mFaltaCorte = mTRAB.FechaUltimoMov
			End If

			mExpresionDiasPermisoSinSueldo = "(cve146='" + mTRAB.Clave.Trim + "') and " +
											 "(fha194>='" + Format(mFaltaCorte, "dd/MM/yyyy") + "' and " +
											  "fha194<='" + Format(mFaltaAlFinal, "dd/MM/yyyy") + "') and (tipo ='P')"
			mValor = gdtFALTAS.Select(mExpresionDiasPermisoSinSueldo).Length
			If mTRAB.ClaveTipoNomina.Trim = "1" And mValor > 6 Then
				mValor = 6
			End If

			mCONCEPTO("DIASP").Cap1 = mValor
			mCONCEPTO("DIASP").Total = mValor

		Catch ex As System.Exception
			MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Same steps as c_DIASO, counting gdtFALTAS rows with tipo 'R' into DIASR.
	''' </summary>
	Public Overridable Function c_DIASR_DiasRetardo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim mTRAB = mTRABAJADOR
			Dim mCONCEPTO = mCONCEPTOS
			Dim pPeriodoActual = mPERIODO
			Dim mExpresionDiasRetardossss As String
			Dim mFaltaCorte As DateTime
			Dim mFaltaAlFinal As DateTime
			Dim mValor As Integer = 0

			If mCONCEPTO("DIASR").Capturado Then
				mCONCEPTO("DIASR").Total = mCONCEPTO("DIASR").Cap1
				Return Nothing
			End If

			If gPARAMS02.PagoVigencia <> "NO" Then
				Return Nothing
			End If
			If gPARAMS02.TipoCorteAusentismo = "A" Then
				mFaltaCorte = pPeriodoActual.FechaCorteInicial
				mFaltaAlFinal = pPeriodoActual.FechaCorteFinal
			Else
				mFaltaCorte = pPeriodoActual.FechaInicial
				mFaltaAlFinal = pPeriodoActual.FechaFinal
			End If

			If mTRAB.FechaUltimoMov >= mFaltaCorte And mTRAB.FechaUltimoMov <= mFaltaAlFinal Then
				mFaltaCorte = mTRAB.FechaUltimoMov
			End If

			mExpresionDiasRetardossss = "(cve146='" + mTRAB.Clave.Trim + "') and " +
										"(fha194>='" + Format(mFaltaCorte, "dd/MM/yyyy") + "' and " +
										 "fha194<='" + Format(mFaltaAlFinal, "dd/MM/yyyy") + "') and (tipo ='R')"
			mValor = gdtFALTAS.Select(mExpresionDiasRetardossss).Length
			If mTRAB.ClaveTipoNomina.Trim = "1" And mValor > 6 Then
				mValor = 6
			End If

			mCONCEPTO("DIASR").Cap1 = mValor
			mCONCEPTO("DIASR").Total = mValor

		Catch ex As System.Exception
			MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Same steps as c_DIASO, counting gdtFALTAS rows with tipo 'S' into DIASS.
	''' </summary>
	Public Overridable Function c_DIASS_DiasSuspendido(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim mTRAB = mTRABAJADOR
			Dim mCONCEPTO = mCONCEPTOS
			Dim pPeriodoActual = mPERIODO
			Dim mExpresionDiasSuspendido As String
			Dim mFaltaCorte As DateTime
			Dim mFaltaAlFinal As DateTime
			Dim mValor As Integer = 0

			If mCONCEPTO("DIASS").Capturado Then
				mCONCEPTO("DIASS").Total = mCONCEPTO("DIASS").Cap1
				Return Nothing
			End If

			If gPARAMS02.PagoVigencia <> "NO" Then
				Return Nothing
			End If
			If gPARAMS02.TipoCorteAusentismo = "A" Then
				mFaltaCorte = pPeriodoActual.FechaCorteInicial
				mFaltaAlFinal = pPeriodoActual.FechaCorteFinal
			Else
				mFaltaCorte = pPeriodoActual.FechaInicial
				mFaltaAlFinal = pPeriodoActual.FechaFinal
			End If

			If mTRAB.FechaUltimoMov >= mFaltaCorte And mTRAB.FechaUltimoMov <= mFaltaAlFinal Then
				mFaltaCorte = mTRAB.FechaUltimoMov
			End If

			mExpresionDiasSuspendido = "(cve146='" + mTRAB.Clave.Trim + "') and " +
									   "(fha194>='" + Format(mFaltaCorte, "dd/MM/yyyy") + "' and " +
										"fha194<='" + Format(mFaltaAlFinal, "dd/MM/yyyy") + "') and (tipo ='S')"
			mValor = gdtFALTAS.Select(mExpresionDiasSuspendido).Length
			If mTRAB.ClaveTipoNomina.Trim = "1" And mValor > 6 Then
				mValor = 6
			End If

			mCONCEPTO("DIASS").Cap1 = mValor
			mCONCEPTO("DIASS").Total = mValor

		Catch ex As System.Exception
			MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Adds DIASF, DIASO, DIASP, DIASR and DIASS into DAUS, both Cap1 and Total. There is no
	''' Capturado check, so a value typed into DAUS is overwritten. Example: DIASF 2 and DIASO 1
	''' with the rest 0 give DAUS 3.
	''' </summary>
	Public Overridable Function c_DAUS_DiasDeAusentismos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim mTRAB = mTRABAJADOR
			Dim mCONCEPTO = mCONCEPTOS
			Dim pPeriodoActual = mPERIODO
			Dim mFaltaCorte As DateTime
			Dim mFaltaAlFinal As DateTime


			' When PagoVigencia is not "NO", DAUS is left untouched.
			If gPARAMS02.PagoVigencia <> "NO" Then
				Return Nothing
			End If
			If gPARAMS02.TipoCorteAusentismo = "A" Then
				mFaltaCorte = pPeriodoActual.FechaCorteInicial
				mFaltaAlFinal = pPeriodoActual.FechaCorteFinal
			Else
				mFaltaCorte = pPeriodoActual.FechaInicial
				mFaltaAlFinal = pPeriodoActual.FechaFinal
			End If

			If mTRAB.FechaUltimoMov >= mFaltaCorte And mTRAB.FechaUltimoMov <= mFaltaAlFinal Then
				mFaltaCorte = mTRAB.FechaUltimoMov
			End If

			' This sum leaves out DIAST, DINCAP and DIASM. c_DNOM rebuilds DAUS with all eight
			' absence codes in its last branch.
			mCONCEPTO("DAUS").Cap1 =
						mCONCEPTO("DIASF").Cap1 +
						mCONCEPTO("DIASO").Cap1 +
						mCONCEPTO("DIASP").Cap1 +
						mCONCEPTO("DIASR").Cap1 +
						mCONCEPTO("DIASS").Cap1

			mCONCEPTO("DAUS").Total =
						mCONCEPTO("DIASF").Total +
						mCONCEPTO("DIASO").Total +
						mCONCEPTO("DIASP").Total +
						mCONCEPTO("DIASR").Total +
						mCONCEPTO("DIASS").Total
		Catch ex As System.Exception
			MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Counts rows with tipo 'C' in gdtAUSENTISMOSc, with no cap. Only Total is set, so a
	''' non-captured DIASC keeps whatever Cap1 it had.
	''' </summary>
	Public Overridable Function c_DIASC_DiasPermisoConSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim mTRAB = mTRABAJADOR
			Dim mCONCEPTO = mCONCEPTOS
			Dim pPeriodoActual = mPERIODO
			Dim mExpresionDiasCSueldo As String
			Dim mFaltaCorte As DateTime
			Dim mFaltaAlFinal As DateTime
			Dim mValor As Integer = 0

			If mCONCEPTO("DIASC").Capturado Then
				mCONCEPTO("DIASC").Total = mCONCEPTO("DIASC").Cap1
				Return Nothing
			End If

			If gPARAMS02.PagoVigencia <> "NO" Then
				Return Nothing
			End If

			If gPARAMS02.TipoCorteAusentismo = "A" Then
				mFaltaCorte = pPeriodoActual.FechaCorteInicial
				mFaltaAlFinal = pPeriodoActual.FechaCorteFinal
			Else
				mFaltaCorte = pPeriodoActual.FechaInicial
				mFaltaAlFinal = pPeriodoActual.FechaFinal
			End If

			If mTRAB.FechaUltimoMov >= mFaltaCorte And mTRAB.FechaUltimoMov <= mFaltaAlFinal Then
				mFaltaCorte = mTRAB.FechaUltimoMov
			End If

			mExpresionDiasCSueldo = "(cve146='" + mTRAB.Clave.Trim + "') and " +
									"(fha194>='" + Format(mFaltaCorte, "dd/MM/yyyy") + "' and " +
									 "fha194<='" + Format(mFaltaAlFinal, "dd/MM/yyyy") + "') and (tipo ='C')"

			' gdtAUSENTISMOSc is filtered on the same cve146/fha194 columns as gdtFALTAS.
			mValor = gdtAUSENTISMOSc.Select(mExpresionDiasCSueldo).Length

			mCONCEPTO("DIASC").Total = mValor

		Catch ex As System.Exception
			MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Same steps as c_DIASC, counting tipo 'D' into DDESC Total with no cap.
	''' </summary>
	Public Overridable Function c_DDESC_DiasDeDescanso(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim mTRAB = mTRABAJADOR
			Dim mCONCEPTO = mCONCEPTOS
			Dim pPeriodoActual = mPERIODO
			Dim mExpresionDiasDescanso As String
			Dim mFaltaCorte As DateTime
			Dim mFaltaAlFinal As DateTime
			Dim mValor As Integer = 0

			If mCONCEPTO("DDESC").Capturado Then
				mCONCEPTO("DDESC").Total = mCONCEPTO("DDESC").Cap1
				Return Nothing
			End If

			If gPARAMS02.PagoVigencia <> "NO" Then
				Return Nothing
			End If

			If gPARAMS02.TipoCorteAusentismo = "A" Then
				mFaltaCorte = pPeriodoActual.FechaCorteInicial
				mFaltaAlFinal = pPeriodoActual.FechaCorteFinal
			Else
				mFaltaCorte = pPeriodoActual.FechaInicial
				mFaltaAlFinal = pPeriodoActual.FechaFinal
			End If

			If mTRAB.FechaUltimoMov >= mFaltaCorte And mTRAB.FechaUltimoMov <= mFaltaAlFinal Then
				mFaltaCorte = mTRAB.FechaUltimoMov
			End If

			mExpresionDiasDescanso = "(cve146='" + mTRAB.Clave.Trim + "') and " +
									 "(fha194>='" + Format(mFaltaCorte, "dd/MM/yyyy") + "' and " +
									  "fha194<='" + Format(mFaltaAlFinal, "dd/MM/yyyy") + "') and (tipo ='D')"

			mValor = gdtAUSENTISMOSc.Select(mExpresionDiasDescanso).Length

			mCONCEPTO("DDESC").Total = mValor

		Catch ex As System.Exception
			MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Same steps as c_DIASC, counting tipo 'X' into DIASX Total with no cap.
	''' </summary>
	Public Overridable Function c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim mTRAB = mTRABAJADOR
			Dim mCONCEPTO = mCONCEPTOS
			Dim pPeriodoActual = mPERIODO
			Dim mExpresionDiasDescansoXvacaciones As String
			Dim mFaltaCorte As DateTime
			Dim mFaltaAlFinal As DateTime
			Dim mValor As Integer = 0

			If mCONCEPTO("DIASX").Capturado Then
				mCONCEPTO("DIASX").Total = mCONCEPTO("DIASX").Cap1
				Return Nothing
			End If

			If gPARAMS02.PagoVigencia <> "NO" Then
				Return Nothing
			End If

			If gPARAMS02.TipoCorteAusentismo = "A" Then
				mFaltaCorte = pPeriodoActual.FechaCorteInicial
				mFaltaAlFinal = pPeriodoActual.FechaCorteFinal
			Else
				mFaltaCorte = pPeriodoActual.FechaInicial
				mFaltaAlFinal = pPeriodoActual.FechaFinal
			End If

			If mTRAB.FechaUltimoMov >= mFaltaCorte And mTRAB.FechaUltimoMov <= mFaltaAlFinal Then
				mFaltaCorte = mTRAB.FechaUltimoMov
			End If

			mExpresionDiasDescansoXvacaciones = "(cve146='" + mTRAB.Clave.Trim + "') and " +
												"(fha194>='" + Format(mFaltaCorte, "dd/MM/yyyy") + "' and " +
												 "fha194<='" + Format(mFaltaAlFinal, "dd/MM/yyyy") + "') and (tipo ='X')"

			mValor = gdtAUSENTISMOSc.Select(mExpresionDiasDescansoXvacaciones).Length

			mCONCEPTO("DIASX").Total = mValor

		Catch ex As System.Exception
			MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Counts gdtVACACIONES rows with CLAVE_AUSENTISMO 'V'. Unlike the other counters it has no
	''' PagoVigencia check, so it counts in every mode, using TipoCorteVacaciones for the window.
	''' </summary>
	Public Overridable Function c_DVAC_DiasDeVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim mTRAB = mTRABAJADOR
			Dim mCONCEPTO = mCONCEPTOS
			Dim pPeriodoActual = mPERIODO
			Dim mExpresionDiasVacaciones As String
			Dim mFaltaCorte As DateTime
			Dim mFaltaAlFinal As DateTime
			Dim mValor As Integer = 0

			If mCONCEPTO("DVAC").Capturado Then
				mCONCEPTO("DVAC").Total = mCONCEPTO("DVAC").Cap1
				Return Nothing
			End If
			If gPARAMS02.TipoCorteVacaciones = "A" Then
				mFaltaCorte = pPeriodoActual.FechaCorteInicial
				mFaltaAlFinal = pPeriodoActual.FechaCorteFinal
			Else
				mFaltaCorte = pPeriodoActual.FechaInicial
				mFaltaAlFinal = pPeriodoActual.FechaFinal
			End If

			If mTRAB.FechaUltimoMov >= mFaltaCorte And mTRAB.FechaUltimoMov <= mFaltaAlFinal Then
				mFaltaCorte = mTRAB.FechaUltimoMov
			End If

			mExpresionDiasVacaciones = "(CLAVE_TRABAJADOR='" + mTRAB.Clave.Trim + "') and " +
										"(FECHA>='" + Format(mFaltaCorte, "dd/MM/yyyy") + "' and " +
										 "FECHA<='" + Format(mFaltaAlFinal, "dd/MM/yyyy") + "') and " +
														 "(CLAVE_AUSENTISMO ='V')"

			mValor = gdtVACACIONES.Select(mExpresionDiasVacaciones).Length

			' Only Total is set. c_DNOM reads DVAC.Total, and c_DIAS_DiasVacaciones may later
			' overwrite it.
			mCONCEPTO("DVAC").Total = mValor
		Catch ex As System.Exception
			MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Works out DNOM by priority. A captured DNOM also sets the DVIG Total. Failing that, a
	''' captured DVIG passes its Total to DNOM. Failing that, PagoVigencia "SI" gives DiasTrabajados
	''' − DVAC + SEPD. Otherwise it nets vacations, paid leave and all absences out of the worked
	''' days. The result is never below 0.
	''' </summary>
	Function c_DNOM_DiasDeNomina(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim mTRAB As CLS_TRABAJADORc
		Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
		Dim mDiasAusentismo As Double = 0
		Dim mDiasBonoIncapacidadVacaciones As Double = 0
		Dim mDiasNomina As Double = 0
		Dim mDiasAguinaldoVacaciones As Double = 0

		Try
			mTRAB = mTRABAJADOR
			mCONCEPTO = mCONCEPTOS

			If mCONCEPTO("DNOM").Capturado Then
				mCONCEPTO("DNOM").Total = mCONCEPTO("DNOM").Cap1
				mCONCEPTO("DVIG").Total = mCONCEPTO("DNOM").Cap1
			ElseIf mCONCEPTO("DVIG").Capturado Then
				mCONCEPTO("DNOM").Total = mCONCEPTO("DVIG").Total
			ElseIf gPARAMS02.PagoVigencia = "SI" Then
				' mDiasAusentismo and mDiasBonoIncapacidadVacaciones are still 0 in this branch.
				' Example: 15 worked days, DVAC 2, SEPD 1 give DNOM 14.
				mCONCEPTO("DNOM").Total = mTRAB.DiasTrabajados -
						mCONCEPTO("DVAC").Total
				mDiasNomina = mCONCEPTO("DNOM").Total
				mCONCEPTO("DNOM").Total =
						(mDiasNomina -
							 (mDiasAusentismo + mDiasBonoIncapacidadVacaciones)) +
														mCONCEPTO("SEPD").Total
			Else
				' Example: DiasTrabajados 15, SEPD 0, DVAC 2, DIASC 1 give 15 − 3 = 12 before
				' absences.
				mDiasNomina = mTRAB.DiasTrabajados + mCONCEPTO("SEPD").Total
				mDiasAguinaldoVacaciones = mCONCEPTO("DVAC").Total + mCONCEPTO("DIASC").Total
				mDiasAusentismo =
					mCONCEPTO("DIASF").Total +
					mCONCEPTO("DINCAP").Total +
					mCONCEPTO("DIASM").Total +
					mCONCEPTO("DIAST").Total +
					mCONCEPTO("DIASO").Total +
					mCONCEPTO("DIASP").Total +
					mCONCEPTO("DIASR").Total +
					mCONCEPTO("DIASS").Total

				mCONCEPTO("DNOM").Total = mDiasNomina - mDiasAguinaldoVacaciones

				' This first floor comes before absences are subtracted. Example: 3 worked days
				' and 5 vacation days floor to 0, and the final floor then catches 0 − DAUS.
				If mCONCEPTO("DNOM").Total < 0 Then
					mCONCEPTO("DNOM").Total = 0
				End If

				' Each absence Total is copied into its Cap1, so the DAUS Cap1 sum below matches
				' the totals, including captured ones, and later readers of Cap1 see the same
				' figures.
				mCONCEPTO("DIASF").Cap1 = mCONCEPTO("DIASF").Total
				mCONCEPTO("DINCAP").Cap1 = mCONCEPTO("DINCAP").Total
				mCONCEPTO("DIASM").Cap1 = mCONCEPTO("DIASM").Total
				mCONCEPTO("DIAST").Cap1 = mCONCEPTO("DIAST").Total
				mCONCEPTO("DIASO").Cap1 = mCONCEPTO("DIASO").Total
				mCONCEPTO("DIASP").Cap1 = mCONCEPTO("DIASP").Total
				mCONCEPTO("DIASR").Cap1 = mCONCEPTO("DIASR").Total
				mCONCEPTO("DIASS").Cap1 = mCONCEPTO("DIASS").Total
				mCONCEPTO("DAUS").Cap1 =
							mCONCEPTO("DINCAP").Cap1 +
							mCONCEPTO("DIASM").Cap1 +
							mCONCEPTO("DIAST").Cap1 +
							mCONCEPTO("DIASF").Cap1 +
							mCONCEPTO("DIASO").Cap1 +
							mCONCEPTO("DIASP").Cap1 +
							mCONCEPTO("DIASR").Cap1 +
							mCONCEPTO("DIASS").Cap1

				mCONCEPTO("DAUS").Total =
							mCONCEPTO("DINCAP").Total +
							mCONCEPTO("DIASM").Total +
							mCONCEPTO("DIAST").Total +
							mCONCEPTO("DIASF").Total +
							mCONCEPTO("DIASO").Total +
							mCONCEPTO("DIASP").Total +
							mCONCEPTO("DIASR").Total +
							mCONCEPTO("DIASS").Total

				mCONCEPTO("DAUS").Total = mCONCEPTO("DIASF").Total +
							mCONCEPTO("DINCAP").Total +
							mCONCEPTO("DIASM").Total +
							mCONCEPTO("DIAST").Total +
							mCONCEPTO("DIASO").Total +
							mCONCEPTO("DIASP").Total +
							mCONCEPTO("DIASR").Total +
							mCONCEPTO("DIASS").Total

				' Continuing the example: 12 − DAUS 3 leaves DNOM 9. With DAUS 14 the result is
				' −2, which the check below turns into 0.
				mCONCEPTO("DNOM").Total = mCONCEPTO("DNOM").Total - mCONCEPTO("DAUS").Total
			End If

			' This floor covers every branch. For instance, under PagoVigencia "SI" a DVAC larger
			' than DiasTrabajados would otherwise go negative.
			If mCONCEPTO("DNOM").Total < 0 Then
				mCONCEPTO("DNOM").Total = 0
			End If

		Catch ex As Exception
			MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRAB.Clave.Trim & "): " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Adds the Total of every concept listed in ConceptosPrevisionSocial whose TipoConcepto is "P"
	''' onto whatever Total "49" already holds. It then caps EX49 at the daily UMA or minimum wage
	''' times the payroll days, truncated to whole units. It depends on DNOM and DPEND being set
	''' first.
	''' </summary>
	Function c_49_PREVISION_SOCIAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
		Dim mDiasNomina As Integer
		Dim mValor As Double = 0
		Dim mConceptoPrevision As CLS_CONCEPTO
		Dim mClaveConceptoPrevision As String

		Try
			mCONCEPTO = mCONCEPTOS
			' CInt rounds half to even. Example: 14.5 days becomes 14 and 15.5 becomes 16.
			mDiasNomina = CInt(mCONCEPTO("DNOM").Total + mCONCEPTO("DPEND").Total)

			' AplicaUma "SI" picks UMA_Diario; any other value picks SalarioMinimoDf. Example: a
			' rate of 100.5 over 15 days gives 1507.5, truncated to 1507.
			mValor =
				CDec(
					Math.Truncate(
					CDec(CDbl(IIf(mCONCEPTO("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) *
							 mDiasNomina)
					)
			)

			For Each mConceptoPrevision In mCONCEPTOS
				' The key must be a whole entry of ConceptosPrevisionSocial, spaces ignored.
				mClaveConceptoPrevision = mConceptoPrevision.Clave.Trim & ","
				' Example: a list "A1, 23" becomes ",A1,23,". Key 23 searches for ",23," and
				' matches, while key 3 searches for ",3," and does not. A nonzero InStr position
				' counts as True.
				If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", "," & mClaveConceptoPrevision) And
					(mConceptoPrevision.TipoConcepto.Trim = "P") Then

					mCONCEPTO("49").Total += mConceptoPrevision.Total

				End If
			Next

			' EX49 takes the final "49" total, up to the limit held in mValor.
			mCONCEPTO("EX49").Total = mCONCEPTO("49").Total
			' Example: "49" totals 2000 with a limit of 1507, so EX49 is 1507. A total of 900
			' passes through unchanged.
			If mCONCEPTO("EX49").Total > mValor Then
				mCONCEPTO("EX49").Total = mValor
			End If


		Catch ex As System.Exception
			MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Sets DVAC from a captured nonzero Cap1, or from the worker's DiasVacaciones when it is not
	''' captured. A captured 0, or a non-captured count of 0 or less, leaves the existing DVAC
	''' Total, including any count stored by c_DVAC_DiasDeVacaciones.
	''' </summary>
	Public Function c_DIAS_DiasVacaciones(mTRABAJADOR As CLS_TRABAJADORc,
										  mPERIODO As CLS_PERIODO,
										  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
										  mANUALES As CLS_COLLECTION_CONCEPTOS,
										  mSALDOS As CLS_SALDOS_COLLECTION,
										  mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			Dim mVARIABLE As Integer
			Dim mTRAB = mTRABAJADOR
			Dim mCONCEPTO = mCONCEPTOS

			If mCONCEPTO("DVAC").Capturado Then
				If mCONCEPTO("DVAC").Cap1 <> 0 Then
					mCONCEPTO("DVAC").Total = mCONCEPTO("DVAC").Cap1
				End If
			Else
				' Example: DiasVacaciones 4 sets DVAC Total to 4, replacing a table count of, say,
				' 2.
				mVARIABLE = mTRAB.DiasVacaciones
				If mVARIABLE > 0 Then
					mCONCEPTO("DVAC").Total = mVARIABLE
				End If
			End If

		Catch ex As System.Exception
			MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
		End Try
	End Function
End Class
