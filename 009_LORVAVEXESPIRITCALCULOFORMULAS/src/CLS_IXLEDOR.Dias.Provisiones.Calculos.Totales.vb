' Computes one worker's day counts and employer provisions for one payroll period. Each function
' reads and writes the Total and Cap1 of keyed concepts in the shared concepts collection; results
' are never returned. Day functions (DAUS, DINCAP, DVIG, SEPD, DPE, DDESC) feed the provision
' functions: IMSS, INFONAVIT and SAR read the DAUS and DINCAP totals, while aguinaldo, vacation
' and prima read DNOM and DPEND plus a seniority-keyed row from dbTIPOSINTEGRACION. Call order
' matters, because c_DAUS_DiasAusentismos and c_SEPD_SeptimoDia both overwrite DAUS and whichever
' runs last wins. Every function catches its own exception and shows a message box, so totals
' written before the error remain.
#Region "Imports"

Imports LORVAVEX.ESPIRIT.MOD_GLOBALES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

#End Region

Partial Public Class CLS_IXLEDOR : Implements I_FORMULARIO
#Region "Conceptos Categoria 0 "

	''' <summary>
	''' When DVIG was captured, Cap1 is used as is. Otherwise the worker's worked days are reduced
	''' by the DVAC, DIASC and DPXP totals. For example, 15 worked days with DVAC 2, DIASC 1 and
	''' DPXP 0 gives 12.
	''' </summary>
	Public Function c_DVIG_DiasTrabajados(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim cTRABAJADOR As CLS_TRABAJADORc
		Dim cPERIODO As CLS_PERIODO
		Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS

		Dim DiasTrabajados As Double = 0, dDAUS As Double = 0

		Try
			cTRABAJADOR = mTRABAJADOR
			cPERIODO = mPERIODO
			cCONCEPTOS = mCONCEPTOS

			If cCONCEPTOS("DVIG").Capturado Then
				cCONCEPTOS("DVIG").Total = cCONCEPTOS("DVIG").Cap1
			Else
				DiasTrabajados = cCONCEPTOS("DVAC").Total + cCONCEPTOS("DIASC").Total + cCONCEPTOS("DPXP").Total
				' This absence sum is used only by the quincenal check below and is never written
				' to a concept.
				dDAUS = cCONCEPTOS("DIASF").Total + cCONCEPTOS("DIASO").Total + cCONCEPTOS("DIASP").Total + cCONCEPTOS("DIASR").Total + cCONCEPTOS("DIASS").Total
				cCONCEPTOS("DVIG").Total = cTRABAJADOR.DiasTrabajados - DiasTrabajados

				' With PagoVigencia "NO", a period category starting with "Q" and absences above
				' the worked days, DVIG falls back to the full worked days. The inner And
				' evaluates both operands.
				If gPARAMS02.PagoVigencia = "NO" AndAlso (Mid(cPERIODO.Categoria, 1, 1) = "Q" And dDAUS > cTRABAJADOR.DiasTrabajados) Then
					cCONCEPTOS("DVIG").Total = cTRABAJADOR.DiasTrabajados
				End If

				' Negative results, such as when discounted days exceed worked days, are clamped
				' to 0.
				If cCONCEPTOS("DVIG").Total < 0 Then cCONCEPTOS("DVIG").Total = 0
			End If
		Catch ex As Exception
			MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & cTRABAJADOR.Clave.Trim & "): " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' SEPD is one rest day per six days counted. Cap1 is based on nominal days and Total on DVIG,
	''' so DVIG must already be computed. DVIG 12 gives Total 2.
	''' </summary>
	Public Function c_SEPD_SeptimoDia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim cTRABAJADOR As CLS_TRABAJADORc
		Dim cPERIODO As CLS_PERIODO
		Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS

		Try
			cTRABAJADOR = mTRABAJADOR
			cPERIODO = mPERIODO
			cCONCEPTOS = mCONCEPTOS

			cCONCEPTOS("SEPD").Cap1 = cCONCEPTOS("DNOM").Total / 6
			cCONCEPTOS("SEPD").Total = cCONCEPTOS("DVIG").Total / 6

			' Seven-day periods get no separate seventh day, so both values are zeroed after the
			' division.
			If cPERIODO.Dias = 7 Then
				cCONCEPTOS("SEPD").Cap1 = 0
				cCONCEPTOS("SEPD").Total = 0
			End If

			' This overwrites DAUS. The sum covers eight absence concepts, a wider set than the
			' one in c_DVIG_DiasTrabajados because it also includes DINCAP, DIASM and DIAST.
			' Running c_DAUS_DiasAusentismos after this replaces the value.
			If gPARAMS02.PagoVigencia = "NO" Then
				cCONCEPTOS("DAUS").Total = cCONCEPTOS("DIASF").Total + cCONCEPTOS("DINCAP").Total + cCONCEPTOS("DIASM").Total + cCONCEPTOS("DIAST").Total + cCONCEPTOS("DIASO").Total + cCONCEPTOS("DIASP").Total + cCONCEPTOS("DIASR").Total + cCONCEPTOS("DIASS").Total
			Else
				' Si se paga la vigencia de los conceptos, entonces todos concervan 7 dias
				cCONCEPTOS("DAUS").Total = 7
			End If
		Catch ex As Exception
			MessageBox.Show("c_SEPD_SeptimoDia (" & cTRABAJADOR.Clave.Trim & "): " & ex.Message)
		End Try
	End Function

	Public Function c_DAUS_DiasAusentismos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			Dim tTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
			Dim cONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			' A non-zero Cap1 wins. The Capturado flag lets a captured zero also override the
			' worker's own absence count.
			If cONCEPTOS("DAUS").Cap1 <> 0 Or cONCEPTOS("DAUS").Capturado Then
				cONCEPTOS("DAUS").Total = cONCEPTOS("DAUS").Cap1
			Else
				cONCEPTOS("DAUS").Total = tTRABAJADOR.DiasAusentismo
			End If
		Catch ex As Exception
			MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Counts absence rows of type 'PE' whose date falls within the period, both ends inclusive.
	''' Each matching row counts as one day.
	''' </summary>
	Public Function c_DPE_DiasPermisoEspecial(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			Dim tTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
			Dim cONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			'DIAS DE PERMISOS_ESPECIALES
			Dim tablaAUSENTISMOS As DataTable = tTRABAJADOR.GetAusentismos
			Dim len As Integer
			Dim filtro As String

			If Not tablaAUSENTISMOS Is Nothing Then
				' Dates are written as MM/dd/yyyy between # signs, which is the literal form
				' DataTable expressions expect.
				filtro = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
				len = tablaAUSENTISMOS.Select(filtro).Length
			End If
			' When the worker has no absence table, len keeps its default 0, so DPE becomes 0.
			cONCEPTOS("DPE").Total = len
		Catch ex As Exception
			MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
		End Try
	End Function

	Public Function c_DDESC_DiasDescanso(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			Dim cONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			'DIAS DESCANSO...
			cONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso
		Catch ex As Exception
			MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Same override rule as DAUS: a non-zero or captured Cap1 replaces the worker's incapacity
	''' days.
	''' </summary>
	Public Function c_DINCAP_DiasIncapacidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			Dim cONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			If cONCEPTOS("DINCAP").Cap1 <> 0 Or cONCEPTOS("DINCAP").Capturado Then
				cONCEPTOS("DINCAP").Total = cONCEPTOS("DINCAP").Cap1
			Else
				cONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
			End If
		Catch ex As Exception
			MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
		End Try
	End Function

	Public Function c_PIMSP_PROVISION_IMSS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim cPERIODO As CLS_PERIODO
		Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS


		Dim rows() As DataRow
		Dim row As DataRow
		Dim dLimiteSBC As Double
		Dim dSBCsInferiores As Double
		Dim dSBCsSuperiores As Double
		Dim dCFP As Double, dCPP As Double, dPDP As Double, dCRPP As Double, dIVP As Double, dGuarderias As Double, dIVPsobreTotal As Double
		Dim dCVP As Double, dRIESGO As Double
		Dim dDAUS As Integer


		Try
			cPERIODO = mPERIODO
			cCONCEPTOS = mCONCEPTOS
			' The daily base is the UMA when the concept's AplicaUma is "SI", otherwise the
			' minimum wage. Both thresholds below are multiples of it.
			dLimiteSBC = IIf(cCONCEPTOS("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
			dSBCsInferiores = dLimiteSBC * 25
			dSBCsSuperiores = dLimiteSBC * 3
			Dim totalFijas As Double, totalExcedentes As Double, totalPDP As Double, totalCRPP As Double, totalIVPP As Double, totalRIESGO As Double


			' This value stays 0 throughout, so every day count below reduces to the period days
			' minus the discounted days.
			Dim dDiasMesAnterior As Integer = 0

			' The newest rate row dated up to the period's end is used. With no row every rate stays 0, so
			' only the work-risk part can be non-zero.
			rows = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")

			If rows.Length > 0 Then
				row = rows(0)

				dCFP = row("cfp")
				dCPP = row("cpp")
				dPDP = row("pdp")
				dCRPP = row("crpp")
				dIVP = row("ivp")
				dGuarderias = row("guard")
				dIVPsobreTotal = row("ivst")
				' Only cvp is guarded against DBNull. The other rate columns are converted
				' directly.
				dCVP = IIf(Not IsDBNull(row("cvp")), row("cvp"), 0)
			End If

			' DAUS includes DINCAP when it comes from c_SEPD_SeptimoDia, so subtracting it leaves
			' the other absences. Assigning the Double to an Integer rounds it.
			dDAUS = cCONCEPTOS("DAUS").Total - cCONCEPTOS("DINCAP").Total
			Dim diasIncapacidad As Integer = cCONCEPTOS("DINCAP").Total

			'---------------- FIJAS   = Cuotas Fijas
			'---------------- PDP     = Prestaciones en Dinero Patron
			'---------------- IVP     = Invalidez y Vida Patron
			'---------------- CVP     = Cesantia y Vejez Patron
			'---------------- RIESGO  = Riesgos de Trabajo

			rows = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & Replace(mTRABAJADOR.Clave, "'", "''") & "'")

			If rows.Length > 0 Then
				row = rows(0)

				dRIESGO = row("RIESGO_TRABAJO")
			Else
				dRIESGO = 0
			End If


			' Fixed quota uses the base, not the salary, over days net of incapacity. For example,
			' base 100, 15 days, no incapacity and cfp 20 give 100*15*0.20 = 300.
			totalFijas = dLimiteSBC * (cPERIODO.Dias + dDiasMesAnterior - diasIncapacidad) * (dCFP / 100)

			' Only the part of the integrated salary above three times the base pays this rate. At
			' or below that threshold the excess is 0.
			If (mTRABAJADOR.SueldoIntegrado > (dSBCsSuperiores)) Then
				totalExcedentes = (mTRABAJADOR.SueldoIntegrado - dSBCsSuperiores) * (cPERIODO.Dias + dDiasMesAnterior - diasIncapacidad) * (dCPP / 100)
			Else
				totalExcedentes = 0
			End If

			totalPDP = mTRABAJADOR.SueldoIntegrado * (cPERIODO.Dias + dDiasMesAnterior - diasIncapacidad) * (dPDP / 100)


			totalCRPP = mTRABAJADOR.SueldoIntegrado * (cPERIODO.Dias + dDiasMesAnterior - diasIncapacidad) * (dCRPP / 100)
			' Work risk, disability, nursery and retirement parts discount both incapacity and
			' other absences. The fixed, excess, PDP and CRPP parts discount only incapacity.
			totalRIESGO = mTRABAJADOR.SueldoIntegrado * (cPERIODO.Dias + dDiasMesAnterior - (diasIncapacidad + dDAUS)) * (dRIESGO / 100)

			' At or above 25 times the base, the salary is replaced by the base times the ivst
			' factor, which caps the contribution.
			If (mTRABAJADOR.SueldoIntegrado >= (dSBCsInferiores)) Then
				totalIVPP = dLimiteSBC * dIVPsobreTotal * (cPERIODO.Dias - (diasIncapacidad + dDAUS)) * (dIVP / 100)
			Else
				totalIVPP = mTRABAJADOR.SueldoIntegrado * (cPERIODO.Dias + dDiasMesAnterior - (diasIncapacidad + dDAUS)) * (dIVP / 100)
			End If

			Dim totalGuarderias As Double = mTRABAJADOR.SueldoIntegrado * (cPERIODO.Dias + dDiasMesAnterior - (diasIncapacidad + dDAUS)) * (dGuarderias / 100)
			Dim totalCVP As Double
			If mTRABAJADOR.SueldoIntegrado >= dSBCsInferiores Then
				'las que son por uma tiene su total manteniendose
				totalCVP = dLimiteSBC * dIVPsobreTotal * (cPERIODO.Dias + dDiasMesAnterior - (diasIncapacidad + dDAUS)) * (dCVP / 100)
			Else
				'las que son por sbc
				totalCVP = mTRABAJADOR.SueldoIntegrado * (cPERIODO.Dias + dDiasMesAnterior - (diasIncapacidad + dDAUS)) * (dCVP / 100)
			End If



			' The IV and CV parts are also stored separately. PIMSP is the sum of all eight parts.
			cCONCEPTOS("PROIV").Total = totalIVPP
			cCONCEPTOS("PROCV").Total = totalCVP
			cCONCEPTOS("PIMSP").Total = totalFijas + totalExcedentes + totalPDP + totalCRPP + totalRIESGO + totalIVPP + totalGuarderias + totalCVP
		Catch ex As Exception
			MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
		End Try
	End Function

	Public Function c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try

			Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
			Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim cPERIODO As CLS_PERIODO = mPERIODO

			Dim totdias As Integer = Date.DaysInMonth(Year(cPERIODO.FechaInicial), Month(cPERIODO.FechaInicial))
			Dim DiasAgregarDeMesAnterior As Integer = 0
			' One extra day is added only when all of these hold: the start month has 31 days, the
			' category starts with "Q", the period closes the month, the worker type starts with
			' "C", and PagoConfianza is set.
			If totdias = 31 And Mid(cPERIODO.Categoria, 1, 1) = "Q" And cPERIODO.IsMesFin And Mid(cTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
				DiasAgregarDeMesAnterior = 1
			End If

			Dim dDAUS As Integer = cCONCEPTOS("DAUS").Total
			' INFONAVIT is 5% of the integrated salary over paid days. Salary 500, 15 days, 1
			' extra day and DAUS 2 give 500*14*0.05 = 350.
			cCONCEPTOS("PINFP").Total = cTRABAJADOR.SueldoIntegrado * (cPERIODO.Dias + DiasAgregarDeMesAnterior - dDAUS) * 0.05
		Catch ex As Exception
			MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
		End Try
	End Function

	Public Function c_PROAG_PROVISION_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			' Seniority counts completed anniversaries, and the +1 makes the first year 1. A
			' hire in December with a period ending the next January gives 1.
			Dim Antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
			Dim rows() As DataRow
			Dim row As DataRow
			Dim aguinaldo As Double
			' Looks up the integration row by worker type and seniority, with seniority compared
			' as text. With no row, aguinaldo stays 0.
			rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & Antiguedad & "'")
			If rows.Length > 0 Then
				row = rows(0)
				' Annual bonus days are prorated per calendar day. 15 bonus days, 15 paid days and
				' daily salary 300 give 15/365*15*300 ≈ 184.93.
				aguinaldo = (CInt(row("dias_aguinaldo")) / 365) * (cCONCEPTOS("DNOM").Total + cCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
			End If
			cCONCEPTOS("PROAG").Total = aguinaldo
		Catch ex As Exception
			MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Same as PROAG but stored in AGUI, and the days include the extra end-of-month day under the
	''' same five-part condition.
	''' </summary>
	Public Function c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
			Dim cPERIODO As CLS_PERIODO = mPERIODO
			Dim totdias As Integer = Date.DaysInMonth(Year(cPERIODO.FechaInicial), Month(cPERIODO.FechaInicial))
			Dim DiasAgregarDeMesAnterior As Integer = 0
			If totdias = 31 And Mid(cPERIODO.Categoria, 1, 1) = "Q" And cPERIODO.IsMesFin And Mid(cTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
				DiasAgregarDeMesAnterior = 1
			End If
			Dim Antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
			Dim rows() As DataRow
			Dim row As DataRow
			Dim aguinaldo As Double
			rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & Antiguedad & "'")
			If rows.Length > 0 Then
				row = rows(0)
				aguinaldo = (CInt(row("dias_aguinaldo")) / 365) * (cCONCEPTOS("DNOM").Total + cCONCEPTOS("DPEND").Total + DiasAgregarDeMesAnterior) * mTRABAJADOR.SueldoDiario
			End If
			cCONCEPTOS("AGUI").Total = aguinaldo
		Catch ex As Exception
			MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
		End Try
	End Function


	Public Function c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
			Dim cPERIODO As CLS_PERIODO = mPERIODO
			Dim totdias As Integer = Date.DaysInMonth(Year(cPERIODO.FechaInicial), Month(cPERIODO.FechaInicial))
			Dim DiasAgregarDeMesAnterior As Integer = 0
			If totdias = 31 And Mid(cPERIODO.Categoria, 1, 1) = "Q" And cPERIODO.IsMesFin And Mid(cTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
				DiasAgregarDeMesAnterior = 1
			End If
			Dim Antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
			Dim rows() As DataRow
			Dim row As DataRow
			Dim vacaciones As Double
			rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & Antiguedad & "'")
			If rows.Length > 0 Then
				row = rows(0)
				' Annual vacation days are prorated over paid days plus the extra day. A missing
				' integration row leaves PVAC at 0.
				vacaciones = (CInt(row("dias_vacaciones")) / 365) * (cCONCEPTOS("DNOM").Total + cCONCEPTOS("DPEND").Total + DiasAgregarDeMesAnterior) * mTRABAJADOR.SueldoDiario
			End If
			cCONCEPTOS("PVAC").Total = vacaciones
		Catch ex As Exception
			MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
		End Try
	End Function

	Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim Antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
			Dim rows() As DataRow
			Dim row As DataRow
			Dim PvaC As Double
			rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & Antiguedad & "'")
			If rows.Length > 0 Then
				row = rows(0)
				Dim diasVa As Integer = row("dias_vacaciones")
				Dim Prima As Double = row("porcentaje_prima")
				' Applies the premium percent to prorated vacation pay. 12 vacation days, 15 paid
				' days, salary 300 and 25% give about 36.99.
				PvaC = (diasVa / 365) * (cCONCEPTOS("DNOM").Total + cCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario * (Prima / 100)
			End If
			cCONCEPTOS("PROPV").Total = PvaC
		Catch ex As Exception
			MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
		End Try
	End Function

	Public Function c_SAR_PROVISION_SAR_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
			Dim cPERIODO As CLS_PERIODO = mPERIODO

			Dim totdias As Integer = Date.DaysInMonth(Year(cPERIODO.FechaInicial), Month(cPERIODO.FechaInicial))
			Dim DiasAgregarDeMesAnterior As Integer = 0
			If totdias = 31 And Mid(cPERIODO.Categoria, 1, 1) = "Q" And cPERIODO.IsMesFin And Mid(cTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
				DiasAgregarDeMesAnterior = 1
			End If

			Dim total As Double
			Dim dDAUS As Integer = cCONCEPTOS("DAUS").Total
			' SAR is 2% of the integrated salary over period days plus the extra day minus DAUS,
			' the same shape as INFONAVIT.
			total = mTRABAJADOR.SueldoIntegrado * (cPERIODO.Dias + DiasAgregarDeMesAnterior - dDAUS) * 0.02

			cCONCEPTOS("SAR").Total = total
		Catch ex As Exception
			MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
		End Try
	End Function


	Public Function c_AYDE_Deportes_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

			' A fixed 210 is set only for active SAB workers in company 003, branch 043. For
			' anyone else, the AYDE total is left as it was, not reset.
			If cTRABAJADOR.Activo Then
				If cTRABAJADOR.TipoTrabajador.Trim = "SAB" Then
					If cTRABAJADOR.ClaveCompania.Trim = "003" And cTRABAJADOR.ClaveSucursal.Trim = "043" Then
						cCONCEPTOS("AYDE").Total = 210
					End If
				End If
			End If
		Catch ex As Exception
			MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
		End Try
	End Function


	Public Function c_PERC_PERCEPCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			' Both totals are reset first so that repeated runs do not accumulate. The concept
			' totals should be final before this runs.
			mCONCEPTOS("PERC").Total = 0
			mCONCEPTOS("NOGR").Total = 0

			For Each cCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
				If cCONCEPTO.TipoConcepto.Trim = "P" And cCONCEPTO.Totaliza = True Then
					mCONCEPTOS("PERC").Total += cCONCEPTO.Total
				End If
				' A perception of class AJUSTE is added to NOGR whatever its Totaliza flag, so one
				' concept can count in both PERC and NOGR.
				If cCONCEPTO.TipoConcepto.Trim = "P" And cCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
					mCONCEPTOS("NOGR").Total += cCONCEPTO.Total
				End If
			Next
		Catch ex As Exception
			MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
		End Try
	End Function

#End Region



End Class
