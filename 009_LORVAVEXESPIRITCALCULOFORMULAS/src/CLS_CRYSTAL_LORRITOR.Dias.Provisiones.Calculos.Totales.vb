' Computes a worker's payroll day counts and employer provisions and writes each result into the
' Total (and sometimes Cap1) of an entry in the concepts collection, keyed by a concept code;
' nothing is returned. The methods share results through that collection, so call order matters.
' DVIG needs DVAC, DIASC, DPXP and the other day concepts already filled. PIMSP, PINFP and SAR
' read DAUS, which both the seventh-day and absence methods overwrite, so whichever ran last wins.
' The provisions read DNOM and DPEND, and PERC must run after every perception it totals. Rates
' and factors come from the global gPARAMS02 and the dbPORCIMSS, dbTIPOSINTEGRACION and
' gdtREgPATRONALES tables, and any exception is shown in a message box rather than rethrown.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_CRYSTAL_LORRITOR
	Implements I_FORMULARIO


	' = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =
	' = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =
	' DIAS TRABAJADOS
	Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim TRABAJADOR As CLS_TRABAJADORc
		Dim PERIODO As CLS_PERIODO
		Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

		Dim DiasSeguro As Double = 0D

		Dim DiasOtros As Double = 0D

		Try
			TRABAJADOR = mTRABAJADOR : PERIODO = mPERIODO : CONCEPTOS = mCONCEPTOS
			' A captured DVIG bypasses all derivation: the manually entered Cap1 becomes the total
			' as is.
			If CONCEPTOS.Item("DVIG").Capturado = True Then
				CONCEPTOS.Item("DVIG").Total = CONCEPTOS.Item("DVIG").Cap1
			Else
				' DiasSeguro is subtracted from worked days. For example, 15 worked days with DVAC
				' 2, DIASC 0 and DPXP 1 gives DVIG 12.
				DiasSeguro = CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("DIASC").Total + CONCEPTOS.Item("DPXP").Total
				DiasOtros = CONCEPTOS.Item("DIASF").Total + CONCEPTOS.Item("DIASO").Total + CONCEPTOS.Item("DIASP").Total + CONCEPTOS.Item("DIASR").Total + CONCEPTOS.Item("DIASS").Total
				CONCEPTOS.Item("DVIG").Total = TRABAJADOR.DiasTrabajados - DiasSeguro
				' DiasOtros is used only here. With PagoVigencia "NO", a category starting with
				' "Q" and more other-day absences than worked days, DVIG falls back to the full
				' worked days instead of the subtraction.
				If gPARAMS02.PagoVigencia = "NO" AndAlso (Mid$(PERIODO.Categoria, 1, 1) = "Q" And DiasOtros > TRABAJADOR.DiasTrabajados) Then
					CONCEPTOS.Item("DVIG").Total = TRABAJADOR.DiasTrabajados
				End If
				' Clamps the result at zero; 5 worked days with DiasSeguro 7 would otherwise give
				' -2.
				If CONCEPTOS.Item("DVIG").Total < 0D Then CONCEPTOS.Item("DVIG").Total = 0D
			End If
		Catch ex As Exception
			' The error is only displayed, so DVIG keeps whatever Total it held before the failing
			' step.
			MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
		End Try
	End Function

	' = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =
	' = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =
	' SEPTIMO DIA PAGADO
	Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim TRABAJADOR As CLS_TRABAJADORc
		Dim PERIODO As CLS_PERIODO
		Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

		Dim Pago_Septimo As Double

		Try
			TRABAJADOR = mTRABAJADOR : PERIODO = mPERIODO : CONCEPTOS = mCONCEPTOS

			If gPARAMS02.PagoVigencia = "NO" Then
				Pago_Septimo = CONCEPTOS.Item("DNOM").Total / 6D
			Else
				Pago_Septimo = CONCEPTOS.Item("DVIG").Total / 6D
			End If

			' Both values are always written, whatever PagoVigencia says: Cap1 is DNOM/6 and Total
			' is DVIG/6. A DVIG of 12 gives a Total of 2.
			CONCEPTOS.Item("SEPD").Cap1 = CONCEPTOS.Item("DNOM").Total / 6D
			CONCEPTOS.Item("SEPD").Total = CONCEPTOS.Item("DVIG").Total / 6D
			' In a single-line If, both colon-separated assignments belong to the condition, so
			' seven-day periods zero Cap1 and Total together.
			If PERIODO.Dias = 7 Then CONCEPTOS.Item("SEPD").Cap1 = 0D : CONCEPTOS.Item("SEPD").Total = 0D

			' This overwrites DAUS.Total. With PagoVigencia "NO" it becomes the sum of the absence
			' and incapacity day concepts; otherwise it is a fixed 7.
			If gPARAMS02.PagoVigencia = "NO" Then
				CONCEPTOS.Item("DAUS").Total = CONCEPTOS.Item("DIASF").Total +
											   CONCEPTOS.Item("DINCAP").Total +
											   CONCEPTOS.Item("DIASM").Total +
											   CONCEPTOS.Item("DIAST").Total +
											   CONCEPTOS.Item("DIASO").Total +
											   CONCEPTOS.Item("DIASP").Total +
											   CONCEPTOS.Item("DIASR").Total +
											   CONCEPTOS.Item("DIASS").Total


			Else
				CONCEPTOS.Item("DAUS").Total = 7D
			End If
		Catch ex As Exception
			MessageBox.Show("c_SEPD_SeptimoDia (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
		End Try
	End Function
	' = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =
	' = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =
	' DIAS AUSENTISMO
	Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			With mTRABAJADOR
				With mCONCEPTOS
					' A nonzero Cap1 or the captured flag makes Cap1 the total. A concept captured
					' as 0 therefore yields 0 rather than the worker's DiasAusentismo.
					If .Item("DAUS").Cap1 <> 0 Or .Item("DAUS").Capturado = True Then
						.Item("DAUS").Total = .Item("DAUS").Cap1
					Else
						.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
					End If
				End With
			End With

		Catch ex As Exception
			MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
		End Try
	End Function
	' = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =
	' = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =
	' DIAS PERMISO ESPECIAL

	Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			Dim ausentismosTrabajador As DataTable
			Dim auTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
			Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

			Dim PERIODO As CLS_PERIODO = mPERIODO
			Dim DiasAusentismo As Integer
			ausentismosTrabajador = auTRABAJADOR.GetAusentismos


			' When GetAusentismos returns Nothing, DiasAusentismo stays 0 and DPE is written as 0.
			If Not ausentismosTrabajador Is Nothing Then
				' Counts rows of type 'PE' dated inside the period, both ends inclusive, with
				' dates in the #...# literal form the DataTable expression syntax uses. Each
				' matching row counts as one day, so two rows on one date count twice.
				Dim Filtro1 As String = "(fecha_ausentismo>=#" & Format(PERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(PERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
				DiasAusentismo = ausentismosTrabajador.Select(Filtro1).Length
			End If

			' Written on every call, replacing any previous DPE total.
			CONCEPTOS.Item("DPE").Total = DiasAusentismo

		Catch ex As Exception
			MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
		End Try
	End Function

	' = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =
	' = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =
	' DIAS DESCANSO


	Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			With mTRABAJADOR
				With mCONCEPTOS
					' DDESC has no captured override, unlike DAUS and DINCAP; it always takes the
					' worker's DiasDescanso.
					.Item("DDESC").Total = mTRABAJADOR.DiasDescanso
				End With
			End With

		Catch ex As Exception
			MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
		End Try
	End Function

	' = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =
	' = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =
	' DIAS INCAPACIDAD Y CALCULO
	Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			With mCONCEPTOS
				' Same capture rule as DAUS: a nonzero Cap1 or the captured flag wins over the
				' worker's DiasIncapacidad.
				If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado = True Then
					.Item("DINCAP").Total = .Item("DINCAP").Cap1
				Else
					.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
		End Try
	End Function
	' = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =
	' = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =
	' PROVISION IMSS
	Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim CFP As Double
			Dim CPP As Double
			Dim PDP As Double
			Dim CRPP As Double
			Dim IVP As Double
			Dim GUARDE As Double
			Dim RET As Double
			Dim IVST As Double

			Dim cuotaFija As Double
			Dim excedente As Double
			Dim prestacionesDinero As Double
			Dim gastosMedicos As Double
			Dim riesgoTrabajo As Double
			Dim invalidezVida As Double
			Dim guarderia As Double

			Dim aplicaDist As Double

			Dim diasIncapacidad As Integer
			Dim Dias_Restar As Double

			Dim PERIODO As CLS_PERIODO = mPERIODO
			With mCONCEPTOS
				' The base is the daily UMA when PIMSP has AplicaUma "SI", otherwise the minimum
				' wage. Both caps scale from it: a base of 100 gives topeSBC 2500 and topeES 300.
				Dim SBC As Double = CDbl(IIf(.Item("PIMSP").AplicaUma = "SI",
											 gPARAMS02.UMA_Diario,
											 gPARAMS02.SalarioMinimoDf))
				Dim topeSBC As Double = SBC * 25
				Dim topeES As Double = SBC * 3

				Dim diasDelMes As Integer = System.DateTime.DaysInMonth _
						(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
				Dim diasAjuste As Double = 0D

				Dim filasIMSS() As DataRow
				Dim RegistroIMSS As DataRow
				' aplicar31dias stays 0 throughout this method, so every day count below reduces
				' to PERIODO.Dias minus absences.
				Dim aplicar31dias As Integer = 0

				' Rates come from the newest dbPORCIMSS row dated no later than the period end
				' date. With no row, every rate stays 0 and the provision is 0.
				filasIMSS = dbPORCIMSS.Select("FECHA<='" &
											  PERIODO.FechaFinal & "'",
											  "FECHA DESC")

				If filasIMSS.Length > 0 Then

					RegistroIMSS = filasIMSS(0)
					' Only retiro, cvp and APINF are checked for DBNull and default to 0; the
					' other rates are read as stored.
					CFP = RegistroIMSS("cfp")
					CPP = RegistroIMSS("cpp")
					PDP = RegistroIMSS("pdp")
					CRPP = RegistroIMSS("crpp")
					IVP = RegistroIMSS("ivp")
					GUARDE = RegistroIMSS("guard")
					IVST = RegistroIMSS("ivst")
					RET = IIf(IsDBNull(RegistroIMSS("retiro")) = False,
							  RegistroIMSS("retiro"), 0)
					aplicaDist = IIf(IsDBNull(RegistroIMSS("cvp")) = False,
									 RegistroIMSS("cvp"), 0)
					Dias_Restar = IIf(IsDBNull(RegistroIMSS("APINF")) = False,
										RegistroIMSS("APINF"), 0)

				End If

				' diasIncapacidad holds DAUS minus DINCAP, so ausenciaEyM + diasIncapacidad equals
				' the DAUS total. With DAUS 3 and DINCAP 1, the first four components lose 1 day
				' and the rest lose 3.
				diasIncapacidad = .Item("DAUS").Total - .Item("DINCAP").Total

				' Enfermedad y Maternidad
				Dim ausenciaEyM As Integer = .Item("DINCAP").Total

				' Obtener la clase de riesgo del patrón
				Dim filas() As Data.DataRow
				Dim claveRiesgo As Double
				Dim registro As DataRow
				' The risk rate comes from the first employer-registration row matching the worker
				' key. With no row it is 0, and riesgoTrabajo becomes 0.
				filas = MOD_TABLAS.gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" &
														   mTRABAJADOR.Clave & "'")
				If filas.Length > 0 Then
					registro = filas(0)
					claveRiesgo = registro.Item("RIESGO_TRABAJO")
				Else
					claveRiesgo = 0D
				End If

				'c.P.
				cuotaFija = SBC * (PERIODO.Dias + aplicar31dias - ausenciaEyM) * (CFP / 100)

				'E. y m.
				If mTRABAJADOR.SueldoIntegrado > topeES Then
					' Only the part of the integrated daily wage above three times the base is
					' charged. A base of 100, SueldoIntegrado 400, 15 days and CPP 1.1 give (400 −
					' 300) × 15 × 0.011 = 16.5.
					excedente = (mTRABAJADOR.SueldoIntegrado - topeES) * (PERIODO.Dias + aplicar31dias - ausenciaEyM) * (CPP / 100)
				Else
					excedente = 0

				End If

				'P. en d.p y p.
				prestacionesDinero = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + aplicar31dias - ausenciaEyM) * (PDP / 100)

				'Cuota de R.
				gastosMedicos = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + aplicar31dias - ausenciaEyM) * (CRPP / 100)

				' Riesgo de trabajo
				riesgoTrabajo = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + aplicar31dias - (ausenciaEyM + diasIncapacidad)) * (claveRiesgo / 100)

				' Invalidez y vejez
				If mTRABAJADOR.SueldoIntegrado >= topeSBC Then
					' At or above 25 times the base, the wage is replaced by SBC × IVST, which
					' caps the contribution.
					invalidezVida = SBC * IVST * (PERIODO.Dias - (ausenciaEyM + diasIncapacidad)) * (IVP / 100)
				Else
					invalidezVida = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + aplicar31dias - (ausenciaEyM + diasIncapacidad)) * (IVP / 100)
				End If

				' Guardería y PS.s
				guarderia = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + aplicar31dias - (ausenciaEyM + diasIncapacidad)) * (GUARDE / 100)

				' Provisión Cesantía y Vejez
				If mTRABAJADOR.SueldoIntegrado >= topeSBC Then
					' Uses the same 25-times cap as invalidity, but with the cvp rate; the result
					' is stored separately as PROCV.
					diasAjuste = SBC * IVST * (PERIODO.Dias + aplicar31dias - (ausenciaEyM + diasIncapacidad)) * (aplicaDist / 100)
					Dim neto = .Item("DNOM").Total
					Dim pendiente = .Item("DPEND").Total
					Dim pdrestar = Dias_Restar / 100
				Else
					diasAjuste = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + aplicar31dias - (ausenciaEyM + diasIncapacidad)) * (aplicaDist / 100)
					Dim sueldointdia = mTRABAJADOR.SueldoIntegrado
					Dim neto = .Item("DNOM").Total
					Dim pendiente = .Item("DPEND").Total
					Dim pdrestar = Dias_Restar / 100
				End If

				' PROIV and PROCV keep their components visible on their own, while PIMSP adds all
				' eight components together.
				.Item("PROIV").Total = invalidezVida
				.Item("PROCV").Total = diasAjuste
				.Item("PIMSP").Total = cuotaFija + excedente + prestacionesDinero + gastosMedicos + riesgoTrabajo + invalidezVida + guarderia + diasAjuste
			End With
		Catch ex As Exception
			MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
		End Try

	End Function

	Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mTRABAJADOR
				With mCONCEPTOS
					Dim PERIODO As CLS_PERIODO = mPERIODO
					Dim curdiasmes As Integer = System.DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
					Dim ausenteIMSS As Integer
					Dim bandera31 As Integer = 0

					' bandera31 adds one day only when every condition holds: the start month has
					' 31 days, the category starts with "Q", the period ends the month, the worker
					' type starts with "C" and PagoConfianza is on. The AGUI, PVAC and SAR methods
					' repeat the same test.
					If curdiasmes = 31 And
					Mid$(PERIODO.Categoria, 1, 1) = "Q" And
					PERIODO.IsMesFin = True And
					Mid$(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And
					gPARAMS02.PagoConfianza = True Then
						bandera31 = 1
					End If

					ausenteIMSS = .Item("DAUS").Total
					' 5% of the integrated wage per day. SueldoIntegrado 400 over 15 days plus
					' bandera31 1 minus DAUS 2 gives 400 × 14 × 0.05 = 280.
					.Item("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + bandera31 - ausenteIMSS) * 0.05

				End With
			End With
		Catch ex As Exception
			MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
		End Try
	End Function

	' = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =
	' = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =
	' PROVISION AGUINALDO
	Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			'
			Dim aguinaldo As Double
			'
			Dim filas() As Data.DataRow
			Dim registro As DataRow
			' Seniority counts completed years of service plus one. A hire in December and a
			' period end the next January give 0 + 1 = 1.
			Dim Antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
			'
			filas = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" &
											  mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & Antiguedad & "'")
			'
			If filas.Length > 0 Then
				' Only the first row matching worker type and seniority is used. With no match,
				' aguinaldo stays 0 and PROAG is written as 0.
				registro = filas(0)
				' Annual bonus days are prorated by DNOM + DPEND days. Here 15 bonus days, DNOM
				' 15, DPEND 0 and SueldoDiario 300 give 15/365 × 15 × 300 ≈ 184.93.
				aguinaldo = CInt(registro("dias_aguinaldo")) / 365 * (CONCEPTOS.Item("DNOM").Total + CONCEPTOS.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
			End If
			'
			CONCEPTOS.Item("PROAG").Total = aguinaldo
			'
		Catch ex As Exception
			MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
		End Try
	End Function

	Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
			Dim PERIODO As CLS_PERIODO = mPERIODO
			'
			Dim aguinaldo As Double

			Dim curdiasmes As Integer = System.DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
			Dim bandera31 As Integer = 0
			If curdiasmes = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" And PERIODO.IsMesFin = True And Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then bandera31 = 1
			'
			Dim Antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
			'
			Dim filas() As Data.DataRow
			Dim registro As DataRow

			filas = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" &
											  mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & Antiguedad & "'")
			'
			If filas.Length > 0 Then
				registro = filas(0)
				' Same as PROAG, but bandera31 adds a day and the result goes to AGUI. With the
				' earlier numbers and bandera31 1: 15/365 × 16 × 300 ≈ 197.26.
				aguinaldo = CInt(registro("dias_aguinaldo")) / 365 * (CONCEPTOS.Item("DNOM").Total + CONCEPTOS.Item("DPEND").Total + bandera31) * mTRABAJADOR.SueldoDiario
			End If
			'
			CONCEPTOS.Item("AGUI").Total = aguinaldo
			'
		Catch ex As Exception
			MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
		End Try
	End Function

	' = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =
	' = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =
	' PROVISION VACACIONES
	Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
			Dim PERIODO As CLS_PERIODO = mPERIODO
			'
			Dim vacaciones As Double
			'
			Dim curdiasmes As Integer = System.DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
			Dim bandera31 As Integer = 0
			If curdiasmes = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" And PERIODO.IsMesFin = True And Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then bandera31 = 1
			'
			Dim Antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
			'
			Dim filas() As Data.DataRow
			Dim registro As DataRow
			filas = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" &
											  mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & Antiguedad & "'")
			'
			If filas.Length > 0 Then
				registro = filas(0)
				' 12 vacation days, DNOM 15, DPEND 0, bandera31 0 and SueldoDiario 300 give 12/365
				' × 15 × 300 ≈ 147.95.
				vacaciones = CInt(registro("dias_vacaciones")) / 365 * (CONCEPTOS.Item("DNOM").Total + _
																	   CONCEPTOS.Item("DPEND").Total + _
																	   bandera31) * _
							 mTRABAJADOR.SueldoDiario
			End If
			'
			CONCEPTOS.Item("PVAC").Total = vacaciones
			'
		Catch ex As Exception
			MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
		End Try
	End Function

	' = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =
	' = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =
	' PROVISION PRIMA VACACIONES

	Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			'
			Dim Prima As Double
			'
			Dim Antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
			'
			Dim filas() As Data.DataRow
			Dim registro As DataRow
			filas = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" &
											  mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & Antiguedad & "'")
			'
			If filas.Length > 0 Then
				registro = filas(0)
				Dim DiasVac As Integer = registro("dias_vacaciones")
				Dim pct As Double = registro("porcentaje_prima")
				' Uses the PVAC formula without bandera31, scaled by porcentaje_prima. The PVAC
				' numbers at 25% give about 36.99.
				Prima = (DiasVac / 365) * (CONCEPTOS.Item("DNOM").Total + CONCEPTOS.Item("DPEND").Total) * _
						mTRABAJADOR.SueldoDiario * (pct / 100)
				'
			End If
			'
			CONCEPTOS.Item("PROPV").Total = Prima
			'
		Catch ex As Exception
			MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
		End Try
	End Function


	Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
				Dim PERIODO As CLS_PERIODO = mPERIODO
				Dim curdiasmes As Integer = System.DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
				Dim bandera31 As Integer = 0
				Dim ausenteIMSS As Integer
				If curdiasmes = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" And PERIODO.IsMesFin = True And Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then bandera31 = 1
				ausenteIMSS = .Item("DAUS").Total
				' 2% of the integrated wage over the same day count as PINFP. 400 × 14 × 0.02 =
				' 112.
				Dim SAR As Double = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + bandera31 - ausenteIMSS) * 0.02
				.Item("SAR").Total = SAR
			End With
		Catch ex As Exception
			MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
		End Try
	End Function



	Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
				' AYDE is set to 210 only for active "SAB" workers in company "003", branch "043".
				' Any other worker's AYDE keeps its previous total.
				If TRABAJADOR.Activo = True Then
					If TRABAJADOR.TipoTrabajador.Trim() = "SAB" Then
						If TRABAJADOR.ClaveCompania.Trim() = "003" And TRABAJADOR.ClaveSucursal.Trim() = "043" Then
							.Item("AYDE").Total = 210
						End If
					End If
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
		End Try
	End Function


	Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS

				' Both accumulators are reset first, so running this again does not add on top of
				' an earlier sum.
				.Item("PERC").Total = 0D
				.Item("NOGR").Total = 0D

				Dim concepto As CLS_CONCEPTO
				'
				For Each concepto In mCONCEPTOS
					' PERC sums type "P" concepts flagged Totaliza, and NOGR sums type "P"
					' concepts of class "AJUSTE"; a concept meeting both tests adds to both.
					If concepto.TipoConcepto.Trim() = "P" And concepto.Totaliza = True Then
						.Item("PERC").Total += concepto.Total
					End If

					If concepto.TipoConcepto.Trim() = "P" And concepto.ClaseCon.Trim() = "AJUSTE" Then
						.Item("NOGR").Total += concepto.Total
					End If

				Next
			End With
		Catch ex As Exception
			MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
		End Try
	End Function
End Class
