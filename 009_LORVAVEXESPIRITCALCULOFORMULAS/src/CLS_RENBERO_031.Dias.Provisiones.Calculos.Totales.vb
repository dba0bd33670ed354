' Computes one worker's day counts and employer provisions for a payroll period, and writes each
' result into the Total (and in one case Cap1) of a concept looked up by code in the shared
' concept collection. The methods return no value and communicate only through those concept
' totals, so call order matters: DVIG feeds SEPD; DAUS and DINCAP feed the IMSS, INFONAVIT and SAR
' provisions; DNOM and DPEND feed the bonus and vacation provisions; PERC sums whatever perception
' totals exist when it runs. Both c_SEPD_SeptimoDia and c_DAUS_DiasAusentismos write DAUS, so
' whichever runs last before the provisions decides their absence days. Global parameters in
' gPARAMS02 and the rate tables dbPORCIMSS, gdtREgPATRONALES and dbTIPOSINTEGRACION are read but
' never changed here. Each method catches its own exception, shows it in a message box and returns
' normally, leaving any totals already written.
Option Strict Off
Option Explicit On

Partial Public Class CLS_RENBERO_031
       Implements I_FORMULARIO

#Region "c_DVIG_DiasTrabajados"

	''' <summary>
	''' Effective worked days into DVIG. A captured value is copied from Cap1; otherwise DVIG =
	''' DiasTrabajados minus the DVAC, DIASC and DPXP totals, then floored at 0. Example: 15 worked
	''' days, DVAC 2, DIASC 1, DPXP 0 gives DVIG 12.
	''' </summary>
	Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		'---------------------------------------------------------------------------------------------------
		'USADO COMO: DIAS EFECTIVOS DE TRABAJO
		'---------------------------------------------------------------------------------------------------
		Dim pTRABAJADOR As CLS_TRABAJADORc
		With Me
			Try
				Dim pPERIODO As CLS_PERIODO
				Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS

				'--- ASIGNACION DE VARIABLES
				pTRABAJADOR = mTRABAJADOR
				pPERIODO = mPERIODO
				pCONCEPTOS = mCONCEPTOS

				Dim dDiasTotalAjuste As Double = 0
				Dim dDiasAjuste As Double = 0

				'Si el concepto se capturó manualmente entonces no se calcula
				If pCONCEPTOS("DVIG").Capturado Then
					' Cap1 is copied as-is, and the floor at 0 below applies only to the
					' calculated branch, so a negative captured value is kept.
					pCONCEPTOS("DVIG").Total = pCONCEPTOS("DVIG").Cap1
				Else
					' These three totals are the only ones subtracted from the worked days.
					dDiasAjuste = pCONCEPTOS("DVAC").Total + pCONCEPTOS("DIASC").Total + pCONCEPTOS("DPXP").Total
					' This second sum is never subtracted; it is used only in the quincena test
					' below.
					dDiasTotalAjuste = pCONCEPTOS("DIASF").Total + pCONCEPTOS("DIASO").Total + pCONCEPTOS("DIASP").Total + pCONCEPTOS("DIASR").Total + pCONCEPTOS("DIASS").Total
					pCONCEPTOS("DVIG").Total = pTRABAJADOR.DiasTrabajados - dDiasAjuste

					' The override applies only when PagoVigencia is exactly "NO" and the period
					' category starts with "Q". Example: 15 worked days and DIASF..DIASS summing
					' to 16 sets DVIG back to 15, discarding the subtraction just made.
					If gPARAMS02.PagoVigencia = "NO" Then
						If (Mid(pPERIODO.Categoria, 1, 1) = "Q") And (dDiasTotalAjuste > pTRABAJADOR.DiasTrabajados) Then
							pCONCEPTOS("DVIG").Total = pTRABAJADOR.DiasTrabajados
						End If
					End If

					' A negative result, e.g. 10 worked days less 12 adjustment days, is clamped
					' to 0.
					If pCONCEPTOS("DVIG").Total < 0 Then
						pCONCEPTOS("DVIG").Total = 0
					End If
				End If


			Catch ex As Exception
				' The method returns without rethrowing, so DVIG keeps whatever value it held when
				' the exception occurred.
				MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & pTRABAJADOR.Clave.Trim & "): " & ex.Message)
			End Try
		End With

	End Function

#End Region

#Region "c_SEPD_SeptimoDia"

	''' <summary>
	''' Seventh-day concept SEPD from sixths of the day counts: Cap1 = DNOM/6 and Total = DVIG/6,
	''' both zeroed for 7-day periods. Example: DNOM 15 and DVIG 12 give Cap1 2.5 and Total 2. It
	''' needs DVIG computed first, and it also overwrites DAUS.
	''' </summary>
	Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		'---------------------------------------------------------------------------------------------------
		'USADO COMO: SEPTIMO DIA
		'---------------------------------------------------------------------------------------------------
		Dim pTRABAJADOR As CLS_TRABAJADORc
		With Me
			Try
				Dim pPERIODO As CLS_PERIODO
				Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS

				'--- ASIGNACION DE VARIABLES
				pTRABAJADOR = mTRABAJADOR
				pPERIODO = mPERIODO
				pCONCEPTOS = mCONCEPTOS
				Dim dValorSeptimo As Double

				If gPARAMS02.PagoVigencia = "NO" Then
					dValorSeptimo = pCONCEPTOS("DNOM").Total / 6
				Else
					dValorSeptimo = pCONCEPTOS("DVIG").Total / 6
				End If

				' Only these two lines reach SEPD, and they do so regardless of PagoVigencia.
				pCONCEPTOS("SEPD").Cap1 = pCONCEPTOS("DNOM").Total / 6
				pCONCEPTOS("SEPD").Total = pCONCEPTOS("DVIG").Total / 6

				' A period of exactly 7 days clears both values, so weekly periods never carry
				' SEPD.
				If pPERIODO.Dias = 7 Then
					pCONCEPTOS("SEPD").Cap1 = 0
					pCONCEPTOS("SEPD").Total = 0
				End If

				' With PagoVigencia "NO", DAUS becomes the sum of the eight absence concepts, e.g.
				' DIASF 1 + DINCAP 2 + all others 0 gives 3.
				If gPARAMS02.PagoVigencia = "NO" Then
					pCONCEPTOS("DAUS").Total = pCONCEPTOS("DIASF").Total + pCONCEPTOS("DINCAP").Total + pCONCEPTOS("DIASM").Total + pCONCEPTOS("DIAST").Total + pCONCEPTOS("DIASO").Total + pCONCEPTOS("DIASP").Total + pCONCEPTOS("DIASR").Total + pCONCEPTOS("DIASS").Total
				Else
					' Any PagoVigencia other than "NO" sets DAUS to a fixed 7, which the IMSS,
					' INFONAVIT and SAR provisions then subtract from the period days unless
					' c_DAUS_DiasAusentismos runs after this.
					pCONCEPTOS("DAUS").Total = 7
				End If

			Catch ex As Exception
				MessageBox.Show("c_SEPD_SeptimoDia (" & pTRABAJADOR.Clave.Trim & "): " & ex.Message)
			End Try
		End With

	End Function

#End Region

#Region "c_DAUS_DiasAusentismos"

	''' <summary>
	''' Sets DAUS either from the manual Cap1 or from the worker's DiasAusentismo, replacing any
	''' value c_SEPD_SeptimoDia wrote earlier.
	''' </summary>
	Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		'---------------------------------------------------------------------------------------------------
		'DIAS DE AUSENTISMOS DEL TRABAJADOR
		'---------------------------------------------------------------------------------------------------
           With Me
			Try
                   Dim pTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                   Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

				' A nonzero Cap1 is used even when Capturado is false; a Cap1 of 0 is used only
				' when Capturado is true, otherwise 0 means "calculate".
				If pCONCEPTOS("DAUS").Cap1 <> 0 Or pCONCEPTOS("DAUS").Capturado Then
					pCONCEPTOS("DAUS").Total = pCONCEPTOS("DAUS").Cap1
				Else
					pCONCEPTOS("DAUS").Total = pTRABAJADOR.DiasAusentismo
				End If

			Catch ex As Exception
				MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
			End Try
		End With

	End Function

#End Region

#Region "c_DPE_DiasPermisoEspecial"

	''' <summary>
	''' Counts the worker's special-leave absence rows ('PE') whose date falls in the period,
	''' inclusive at both ends, and stores the count in DPE. Example: three PE rows dated inside the
	''' period give DPE 3.
	''' </summary>
	Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		'---------------------------------------------------------------------------------------------------
		'DIAS DE PERMISO ESPECIAL DEL TRABAJADOR
		'---------------------------------------------------------------------------------------------------
           With Me
			Try
                   Dim pTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                   Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

				Dim pPERIODO As CLS_PERIODO = mPERIODO
				Dim DiasAusentismos As System.Data.DataTable = pTRABAJADOR.GetAusentismos
				Dim iLength As Integer
                   Dim sFiltro As String

				' With no absence table, iLength keeps its default 0, so DPE is written as 0
				' rather than left unchanged.
				If Not (DiasAusentismos Is Nothing) Then
					' The #...# delimiters make DataTable.Select compare the column against date
					' literals.
					sFiltro = "(fecha_ausentismo>=#" & Format(pPERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(pPERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
					' Only the number of matching rows matters; each row counts as one day
					' regardless of its other columns.
					iLength = DiasAusentismos.Select(sFiltro).Length
				End If
				pCONCEPTOS("DPE").Total = iLength

			Catch ex As Exception
				MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
			End Try
		End With

	End Function

#End Region

#Region "c_DDESC_DiasDescanso"

	''' <summary>
	''' Copies the worker's rest days straight into DDESC with no captured-value check.
	''' </summary>
	Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		'---------------------------------------------------------------------------------------------------
		'DIAS DE DESCANSO DEL TRABAJADOR
		'---------------------------------------------------------------------------------------------------
           With Me
			Try
				mCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso

			Catch ex As Exception
				MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
			End Try
		End With

	End Function

#End Region

#Region "c_DINCAP_DiasIncapacidad"

	''' <summary>
	''' Same rule as DAUS: a nonzero Cap1, or any Cap1 when Capturado is true, wins over the
	''' worker's DiasIncapacidad. DINCAP must be set before the IMSS provision, which subtracts it.
	''' </summary>
	Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		'---------------------------------------------------------------------------------------------------
		' DIAS DE INCAPACIDAD
		'---------------------------------------------------------------------------------------------------
		With Me
			Try
				Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
				If pCONCEPTOS("DINCAP").Cap1 <> 0 Or pCONCEPTOS("DINCAP").Capturado Then
					pCONCEPTOS("DINCAP").Total = pCONCEPTOS("DINCAP").Cap1
				Else
					pCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
				End If

			Catch ex As Exception
				MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
			End Try

		End With
	End Function

#End Region


#Region "c_PIMSP_PROVISION_IMSS_"

	''' <summary>
	''' Employer IMSS provision: eight components, each a salary times a day count times a
	''' percentage rate from the newest dbPORCIMSS row, summed into PIMSP; the invalidity and
	''' retirement parts are also stored in PROIV and PROCV. Day counts subtract DINCAP, and some
	''' also subtract the remaining absences (DAUS - DINCAP).
	''' </summary>
	Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		'---------------------------------------------------------------------------------------------------
		' PROVISION_IMSS
		'---------------------------------------------------------------------------------------------------
           With Me
               Dim pPERIODO As CLS_PERIODO
               Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS

               Try
                   '--- ASIGNACION DE VARIABLES
                   pPERIODO = mPERIODO
                   pCONCEPTOS = mCONCEPTOS

                   ' The base is the UMA daily value when PIMSP's AplicaUma is "SI", otherwise the
                   ' minimum wage; the cap is 25 times the base and the surplus threshold 3 times.
                   ' Example: base 100 gives cap 2500 and threshold 300.
                   Dim SalarioBase As Double = IIf(pCONCEPTOS("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                   Dim TopeSal As Double = SalarioBase * 25
                   Dim VecesUMASalMinimo As Double = SalarioBase * 3

                   Dim Anio As Integer = Year(pPERIODO.FechaInicial)
                   Dim Mes As Integer = Month(pPERIODO.FechaInicial)
                   Dim Dias_Mes As Integer = System.DateTime.DaysInMonth(Anio, Mes)

                   Dim CuotaFija As Double
                   Dim Proporcional As Double
                   Dim Dedicada As Double
                   Dim GastosMed As Double
                   Dim RiesgoTrabajo As Double
                   Dim PorcentajeRiesgoT As Double
                   Dim InvalidezVida As Double
                   Dim GuarderiasPrestacionSoc As Double
                   Dim retiro As Double
                   Dim cesaventia As Double
                   Dim porcentaje_aportacion As Double
                   ' DiasIncapacidad starts at 0 and is never reassigned, so every (Dias +
                   ' DiasIncapacidad - diasIncap) below equals Dias - diasIncap.
                   Dim DiasIncapacidad As Integer = 0

                   ' The rate row is the newest with FECHA up to the period start date. With no
                   ' row, every rate stays 0. Only retiro, cvp and APINF
                   ' are guarded against DBNull. A DBNull in any other column throws, and the
                   ' whole provision is skipped through the catch.
                   Dim drPOR() As DataRow = dbPORCIMSS.Select("FECHA<=#" & pPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                   ' Columns are read by Option Strict Off late binding; PorcentajeRiesgoT is
                   ' loaded from the ivst column and used as a multiplier in the capped formulas.
                   If drPOR.Length > 0 Then
                       With drPOR(0)
                           CuotaFija = .Item("cfp")
                           Proporcional = .Item("cpp")
                           Dedicada = .Item("pdp")
                           GastosMed = .Item("crpp")
                           InvalidezVida = .Item("ivp")
                           GuarderiasPrestacionSoc = .Item("guard")
                           PorcentajeRiesgoT = .Item("ivst")
                           retiro = IIf(IsDBNull(.Item("retiro")), 0, .Item("retiro"))
                           cesaventia = IIf(IsDBNull(.Item("cvp")), 0, .Item("cvp"))
                           porcentaje_aportacion = IIf(IsDBNull(.Item("APINF")), 0, .Item("APINF"))
                       End With
                   End If

                   ' Absences other than incapacity. The Double totals are implicitly rounded to
                   ' Integer, e.g. DAUS 3 and DINCAP 1 give 2.
                   Dim DiasAusentismo As Integer = pCONCEPTOS("DAUS").Total - pCONCEPTOS("DINCAP").Total
                   Dim diasIncap As Integer = pCONCEPTOS("DINCAP").Total

                   ' The first employer-registration row for the worker's key supplies the
                   ' work-risk percentage; no row leaves RiesgoTrabajo at 0, so that component
                   ' becomes 0.
                   Dim drPAT() As DataRow = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
                   If drPAT.Length > 0 Then
                       With drPAT(0)
                           RiesgoTrabajo = .Item("RIESGO_TRABAJO")
                       End With
                   Else
                       RiesgoTrabajo = 0
                   End If

                   ' Example: base 100, 15 period days, 1 incapacity day, cfp 20 gives 100 × 14 ×
                   ' 0.20 = 280.
                   CuotaFija = SalarioBase * (pPERIODO.Dias + DiasIncapacidad - diasIncap) * (CuotaFija / 100)

                   ' Only salary above 3 times the base is charged. Example: SueldoIntegrado 400,
                   ' threshold 300, 14 days, cpp 1 gives 100 × 14 × 0.01 = 14; at or below the
                   ' threshold it is 0.
                   If mTRABAJADOR.SueldoIntegrado > VecesUMASalMinimo Then
                       Proporcional = (mTRABAJADOR.SueldoIntegrado - VecesUMASalMinimo) * (pPERIODO.Dias + DiasIncapacidad - diasIncap) * (Proporcional / 100)
                   Else
                       Proporcional = 0
                   End If
                   ' Dedicada and GastosMed use the full integrated salary over the same 14-day
                   ' count as the fixed fee.
                   Dedicada = mTRABAJADOR.SueldoIntegrado * (pPERIODO.Dias + DiasIncapacidad - diasIncap) * (Dedicada / 100)

                   GastosMed = mTRABAJADOR.SueldoIntegrado * (pPERIODO.Dias + DiasIncapacidad - diasIncap) * (GastosMed / 100)
                   ' From here the day count also drops non-incapacity absences. Example: 15 days,
                   ' 1 incapacity, 2 other absences gives 12 days.
                   RiesgoTrabajo = mTRABAJADOR.SueldoIntegrado * (pPERIODO.Dias + DiasIncapacidad - (diasIncap + DiasAusentismo)) * (RiesgoTrabajo / 100)

                   ' At or above the 25-times cap, the salary factor is SalarioBase ×
                   ' PorcentajeRiesgoT instead of the worker's integrated salary.
                   If mTRABAJADOR.SueldoIntegrado >= TopeSal Then
                       InvalidezVida = SalarioBase * PorcentajeRiesgoT * (pPERIODO.Dias - (diasIncap + DiasAusentismo)) * (InvalidezVida / 100)
                   Else
                       InvalidezVida = mTRABAJADOR.SueldoIntegrado * (pPERIODO.Dias + DiasIncapacidad - (diasIncap + DiasAusentismo)) * (InvalidezVida / 100)
                   End If

                   ' Guarderías uses the integrated salary with no cap branch.
                   GuarderiasPrestacionSoc = mTRABAJADOR.SueldoIntegrado * (pPERIODO.Dias + DiasIncapacidad - (diasIncap + DiasAusentismo)) * (GuarderiasPrestacionSoc / 100)

                   ' retiro is computed with the cvp rate held in cesaventia, so it must be
                   ' calculated before cesaventia is reassigned on the next line.
                   If mTRABAJADOR.SueldoIntegrado >= TopeSal Then
                       retiro = SalarioBase * PorcentajeRiesgoT * (pPERIODO.Dias + DiasIncapacidad - (diasIncap + DiasAusentismo)) * (cesaventia / 100)
                       cesaventia = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DPEND").Total
                       porcentaje_aportacion = (porcentaje_aportacion / 100)
                   Else
                       retiro = mTRABAJADOR.SueldoIntegrado * (pPERIODO.Dias + DiasIncapacidad - (diasIncap + DiasAusentismo)) * (cesaventia / 100)
                       cesaventia = mTRABAJADOR.SueldoIntegrado
                       cesaventia = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DPEND").Total
                       porcentaje_aportacion = (porcentaje_aportacion / 100)
                   End If

                   ' PROIV and PROCV receive copies of these two components, which are also part
                   ' of the PIMSP sum.
                   pCONCEPTOS("PROIV").Total = InvalidezVida
                   pCONCEPTOS("PROCV").Total = retiro

                   ' PIMSP is the plain sum of all eight components; nothing floors them, so a day
                   ' count below zero yields negative parts.
                   pCONCEPTOS("PIMSP").Total = CuotaFija + Proporcional + Dedicada + GastosMed + RiesgoTrabajo + InvalidezVida + GuarderiasPrestacionSoc + retiro

               Catch ex As Exception
                   MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
               End Try
		End With
	End Function
#End Region

#Region "c_PINFP_PROVISION_INFONAVIT_"

	''' <summary>
	''' INFONAVIT provision in PINFP: SueldoIntegrado × (period days + extra day - DAUS) × 0.05.
	''' Example: 500 × (15 + 1 - 2) × 0.05 = 350. No floor is applied, so DAUS above the period days
	''' gives a negative total.
	''' </summary>
	Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		'---------------------------------------------------------------------------------------------------
		' PROVISION INFONAVIT
		'---------------------------------------------------------------------------------------------------
               With Me
                   Dim pTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                   Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

			Try
                   Dim pPERIODO As CLS_PERIODO = mPERIODO
				Dim dias_mes As Integer = System.DateTime.DaysInMonth(Year(pPERIODO.FechaInicial), Month(pPERIODO.FechaInicial))
				Dim dias_extra As Integer = 0

				' The extra day applies only when all five hold: the start month has 31 days, the
				' category starts with "Q", the period ends the month, the worker type starts with
				' "C", and PagoConfianza is set. VB And evaluates every operand.
				If (dias_mes = 31 And Mid(pPERIODO.Categoria, 1, 1) = "Q" And pPERIODO.IsMesFin And Mid(pTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza) Then
					dias_extra = 1
				End If

				Dim dias_incap As Integer = pCONCEPTOS("DAUS").Total ' Ya sumé que está ausente vacaciones ,incapacidad en DAUS
				' DAUS must already hold the final absence count, so this runs after whichever of
				' the DAUS setters runs last.
				pCONCEPTOS("PINFP").Total = pTRABAJADOR.SueldoIntegrado * (pPERIODO.Dias + dias_extra - dias_incap) * 0.05

			Catch ex As Exception
				MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
			End Try
		End With

	End Function

#End Region
#Region "c_PROAG_PROVISION_AGUINALDO_"

	''' <summary>
	''' Year-end bonus provision in PROAG: dias_aguinaldo/365 × (DNOM + DPEND) × SueldoDiario, with
	''' no extra day. Example: 15 bonus days, DNOM 15, DPEND 0, daily salary 200 gives about 123.29.
	''' </summary>
	Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		'---------------------------------------------------------------------------------------------------
		' PROVISION AGUINALDO
		'---------------------------------------------------------------------------------------------------
           With Me
               Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

			Try
				' The year of service in progress: completed years at FechaFinal plus one.
				Dim antig As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
				' antiguedad is compared as a string literal; with no row for this worker type and
				' service year, the total is written as 0.
				Dim sFiltro As String = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antig & "'"
				Dim drTipoIntegra() As System.Data.DataRow = dbTIPOSINTEGRACION.Select(sFiltro)
				Dim Aguinaldo As Double

				If drTipoIntegra.Length > 0 Then
					' VB "/" is floating-point division, so 15/365 is not truncated to 0.
					Aguinaldo = ((CInt(drTipoIntegra(0)!dias_aguinaldo) / 365) * (pCONCEPTOS("DNOM").Total + pCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario)
				End If

				pCONCEPTOS("PROAG").Total = Aguinaldo

			Catch ex As Exception
				MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
			End Try
		End With
	End Function
#End Region

#Region "c_AGUI_PROVISION_AGUINALDO_"

	''' <summary>
	''' Same bonus formula as PROAG but written to AGUI and with the 31st-day extra added to the day
	''' count. Example: 15 bonus days, 15 + 1 days, daily salary 200 gives about 131.51.
	''' </summary>
	Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		'---------------------------------------------------------------------------------------------------
		' PROVISION AGUINALDO
		'---------------------------------------------------------------------------------------------------
           With Me
               Dim pTRABAJADOR As CLS_TRABAJADORc
               Dim pPERIODO As CLS_PERIODO
               Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS

               Try
                   '--- ASIGNACION DE VARIABLES
                   pCONCEPTOS = mCONCEPTOS
                   pTRABAJADOR = mTRABAJADOR
                   pPERIODO = mPERIODO

                   Dim Anio As Integer = Year(pPERIODO.FechaInicial)
                   Dim Mes As Integer = Month(pPERIODO.FechaInicial)
                   Dim Dias_Mes As Integer = System.DateTime.DaysInMonth(Anio, Mes)
                   Dim dias_extra As Integer = 0

                   ' Same five-part extra-day test as the INFONAVIT provision.
                   If Dias_Mes = 31 And Mid(pPERIODO.Categoria, 1, 1) = "Q" And pPERIODO.IsMesFin And Mid(pTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                       dias_extra = 1
                   End If


                   Dim Aguinaldo As Double
                   Dim antig As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                   Dim sFiltro As String = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antig & "'"
                   Dim drTipoIntegra() As System.Data.DataRow = dbTIPOSINTEGRACION.Select(sFiltro)

                   If drTipoIntegra.Length > 0 Then
                       ' The first matching row is used; a DBNull in dias_aguinaldo makes CInt
                       ' throw, so AGUI stays unchanged and the error is shown.
                       Aguinaldo = ((CInt(drTipoIntegra(0)!dias_aguinaldo) / 365) * (pCONCEPTOS("DNOM").Total + pCONCEPTOS("DPEND").Total + dias_extra) * mTRABAJADOR.SueldoDiario)
                   End If
                   pCONCEPTOS("AGUI").Total = Aguinaldo
               Catch ex As Exception
                   MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
               End Try
           End With
	End Function
#End Region

#Region "c_PVAC_PROVISION_VACACIONES_"

	''' <summary>
	''' Vacation provision in PVAC: dias_vacaciones/365 × (DNOM + DPEND + extra day) × SueldoDiario.
	''' Example: 12 vacation days, 15 + 1 days, daily salary 200 gives about 105.21.
	''' </summary>
	Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		'---------------------------------------------------------------------------------------------------
		' PROVISION_VACACIONES_
		'---------------------------------------------------------------------------------------------------
           With Me
               Dim pTRABAJADOR As CLS_TRABAJADORc
               Dim pPERIODO As CLS_PERIODO
               Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS

               Try
                   '--- ASIGNACION DE VARIABLES
                   pCONCEPTOS = mCONCEPTOS
                   pTRABAJADOR = mTRABAJADOR
                   pPERIODO = mPERIODO

                   Dim Anio As Integer = Year(pPERIODO.FechaInicial)
                   Dim Mes As Integer = Month(pPERIODO.FechaInicial)
                   Dim Dias_Mes As Integer = System.DateTime.DaysInMonth(Anio, Mes)
                   Dim dias_extra As Integer = 0

                   If Dias_Mes = 31 And Mid(pPERIODO.Categoria, 1, 1) = "Q" And pPERIODO.IsMesFin And Mid(pTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                       dias_extra = 1
                   End If


                   Dim pvacac As Double
                   Dim antig As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                   Dim sFiltro As String = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antig & "'"
                   Dim drTipoIntegra() As System.Data.DataRow = dbTIPOSINTEGRACION.Select(sFiltro)

                   If drTipoIntegra.Length > 0 Then
                       ' With no table row for the worker type and service year, pvacac stays 0
                       ' and PVAC is written as 0.
                       pvacac = ((CInt(drTipoIntegra(0)!dias_vacaciones) / 365) * (pCONCEPTOS("DNOM").Total + pCONCEPTOS("DPEND").Total + dias_extra) * mTRABAJADOR.SueldoDiario)
                   End If
                   pCONCEPTOS("PVAC").Total = pvacac
               Catch ex As Exception
                   MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
               End Try
           End With
	End Function
#End Region

#Region "c_PROPV_PROVISION_PRIMA_VACACIONES_"

	''' <summary>
	''' Vacation premium provision in PROPV: the vacation-day share of the paid days, times the
	''' daily salary, times porcentaje_prima percent, with no extra day. Example: 12 days, DNOM 15,
	''' salary 200, 25 percent gives about 24.66.
	''' </summary>
	Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		'---------------------------------------------------------------------------------------------------
		' PROVISION PRIMA VACACIONES
		'---------------------------------------------------------------------------------------------------
           With Me
               Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

               Try
                   Dim PropPrima As Double

                   Dim antig As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                   Dim sFiltro As String = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antig & "'"
                   Dim drTipoIntegra() As System.Data.DataRow = dbTIPOSINTEGRACION.Select(sFiltro)

                   If drTipoIntegra.Length > 0 Then
                       ' These implicit conversions throw on DBNull, which skips the PROPV write.
                       Dim dias_vaca As Integer = drTipoIntegra(0)!dias_vacaciones
                       Dim porcentaje_prima As Double = drTipoIntegra(0)!porcentaje_prima
                       PropPrima = ((dias_vaca / 365) * (pCONCEPTOS("DNOM").Total + pCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario * (porcentaje_prima / 100))
                   End If

                   pCONCEPTOS("PROPV").Total = PropPrima
               Catch ex As Exception
                   MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
               End Try
           End With
	End Function
#End Region

#Region "c_SAR_PROVISION_SAR_"

	''' <summary>
	''' Retirement-savings provision in SAR: SueldoIntegrado × (period days + extra day - DAUS) ×
	''' 0.02. Example: 500 × (15 + 0 - 1) × 0.02 = 140.
	''' </summary>
	Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		'---------------------------------------------------------------------------------------------------
		' PROVISION SAR
		'---------------------------------------------------------------------------------------------------
           With Me
               Dim pTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
               Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
               Dim pPERIODO As CLS_PERIODO = mPERIODO

			Try
                   Dim SAR As Double
                   Dim Anio As Integer = Year(pPERIODO.FechaInicial)
                   Dim Mes As Integer = Month(pPERIODO.FechaInicial)
                   Dim Dias_Mes As Integer = System.DateTime.DaysInMonth(Anio, Mes)
                   Dim dias_extra As Integer = 0

                   If Dias_Mes = 31 And Mid(pPERIODO.Categoria, 1, 1) = "Q" And pPERIODO.IsMesFin And Mid(pTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                       dias_extra = 1
                   End If


                   Dim dias_incap As Integer = pCONCEPTOS("DAUS").Total

                   ' As in PINFP, DAUS is subtracted whole and the result is not floored.
                   SAR = mTRABAJADOR.SueldoIntegrado * (pPERIODO.Dias + dias_extra - dias_incap) * 0.02

                   pCONCEPTOS("SAR").Total = SAR
			Catch ex As Exception
				MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
			End Try
		End With
	End Function
#End Region


#Region "c_AYDE_Deportes_"

	''' <summary>
	''' Sets AYDE to 210 only for an active worker whose trimmed type, company and branch codes
	''' match exactly; otherwise AYDE is not written and keeps any earlier total.
	''' </summary>
	Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		'---------------------------------------------------------------------------------------------------
		' AYUDA_DEPORTES
		'---------------------------------------------------------------------------------------------------
		With Me
			Try
                   Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
				Dim pTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
				' The parenthesised And evaluates both company and branch comparisons once the
				' earlier AndAlso terms pass.
				If pTRABAJADOR.Activo = True AndAlso pTRABAJADOR.TipoTrabajador.Trim = "SAB" AndAlso (pTRABAJADOR.ClaveCompania.Trim = "003" And pTRABAJADOR.ClaveSucursal.Trim = "043") Then

					pCONCEPTOS("AYDE").Total = 210

				End If


			Catch ex As Exception
				MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
			End Try
		End With

	End Function

#End Region

#Region "c_PERC_PERCEPCIONES_"

	''' <summary>
	''' Totals perceptions by scanning every concept in the collection, so it must run after the
	''' perceptions it should include.
	''' </summary>
	Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		'---------------------------------------------------------------------------------------------------
		' PERCEPCIONES
		'---------------------------------------------------------------------------------------------------
           With Me
               Dim pCONCEPTO As CLS_CONCEPTO
               Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

			Try
				'---------------------------------------------------------------------------------------------------
				' BUSCAR PERCEPCIONES
				' LAS PERCEPCIONES QUE TOTALIZAN SE SUMAN EN EL CONCEPTO PERC
				' LAS PERCEPCIONES DE CLASE AJUSTE SE SUMAN EN EL CONCEPTO NOGR
				'---------------------------------------------------------------------------------------------------
				pCONCEPTOS("PERC").Total = 0
				' Both sums start from 0, so calling this again recomputes the sums instead of
				' adding to the old totals.
				pCONCEPTOS("NOGR").Total = 0
				' An exception partway through the loop leaves PERC and NOGR holding partial sums.
				For Each pCONCEPTO In pCONCEPTOS
					' Type "P" concepts flagged Totaliza go into PERC. Example: totals 1000 and
					' 200 give PERC 1200.
					If (pCONCEPTO.TipoConcepto.Trim = "P") And (pCONCEPTO.Totaliza) Then
						pCONCEPTOS("PERC").Total += pCONCEPTO.Total
					End If

					' This test is independent of the previous one, so a "P" concept that
					' totalizes and is of class AJUSTE adds to both PERC and NOGR.
					If (pCONCEPTO.TipoConcepto.Trim = "P") And (pCONCEPTO.ClaseCon.Trim = "AJUSTE") Then
						pCONCEPTOS("NOGR").Total += pCONCEPTO.Total
					End If
				Next

			Catch ex As Exception
				MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
			End Try
		End With

	End Function

#End Region

End Class
