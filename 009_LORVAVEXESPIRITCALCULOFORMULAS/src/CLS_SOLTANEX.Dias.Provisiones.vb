' Computes a worker's day counts and employer provisions for one payroll period, as formula
' methods that read and write the Total and Cap1 fields of a shared concept collection keyed by
' concept code. The day counts (DVAC, DAUS, DINCAP, DPE, DDESC) come from a captured value or from
' worker properties. DVIG subtracts those counts from worked days, and c_SEPD_SeptimoDia turns
' absence counts into deduction concepts 02A through 02L. The provision methods then read DNOM,
' SEPD, DVAC, DPEND, DAUS and related Totals, so they depend on those concepts already being
' filled for the same worker. Rates and entitlements come from global tables and gPARAMS02, and
' each method catches its own errors and shows them in a message box.
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT
Imports System.Data
Imports System.Windows.Forms


Partial Public Class CLS_SOLTANEX
	Implements I_FORMULARIO

#Region "MIS VARIABLES"
#End Region

#Region "MIS FORMULAS"
	''' <summary>
	''' Fills DVAC from the captured value or from the worker's vacation days, and returns no value.
	''' </summary>
	Public Function c_DIAS_DiasVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			'*******************************************************************************
			' CONCEPTO	:	DVAC	DIAS DE VACACIONES
			' VERSION	:	0000
			' USUARIO	:	Supervisor
			' FECHA		:	04/07/2006
			'*******************************************************************************
			With mTRABAJADOR
				With mCONCEPTOS
					Dim dias As Integer

					' A captured DVAC is used only when Cap1 is nonzero, so a captured zero leaves
					' Total as it was. In the computed branch, zero or negative worker days also
					' leave Total untouched.
					If .Item("DVAC").Capturado Then
						If .Item("DVAC").Cap1 <> 0D Then .Item("DVAC").Total = .Item("DVAC").Cap1
					Else
						dias = mTRABAJADOR.DiasVacaciones

						If dias > 0 Then
							.Item("DVAC").Total = dias
						End If
					End If

				End With
			End With
		Catch ex As Exception
			MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Computes DVIG, the days credited for the period: worked days minus days already counted
	''' elsewhere, then capped or reduced by absences depending on period category and global
	''' parameters, and never left negative.
	''' </summary>
	Public Function c_DVIG_DiasTrabajados(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim tr As CLS_TRABAJADORc
		Dim pe As CLS_PERIODO

		Dim faux1 As Double = 0.0
		Dim faux2 As Double = 0.0

		Try
			With mTRABAJADOR
				tr = mTRABAJADOR

				With mPERIODO
					pe = mPERIODO
				End With

				With mCONCEPTOS
					If .Item("DVIG").Capturado Then
						.Item("DVIG").Total = .Item("DVIG").Cap1
					Else
						' faux1 holds days that are always taken off worked days. Vacation enters
						' through its Cap1, not its Total.
						faux1 = .Item("DVAC").Cap1 + .Item("DIASC").Total + .Item("DIASX").Total + .Item("DPXP").Total + _
								.Item("DIASZ").Total

						' faux2 holds absence days, which are subtracted only when PagoVigencia is
						' "NO".
						faux2 = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + _
								.Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total + .Item("DIASU").Total

						' @2012.10.03
						.Item("DVIG").Total = tr.DiasTrabajados - faux1
						' Periods whose category starts with "S" are capped at 6. For example, 7
						' worked days with faux1 = 0 gives 7, which becomes 6.
						If (Mid(pe.Categoria.Trim, 1, 1) = "S") And (.Item("DVIG").Total > 6) Then
							.Item("DVIG").Total = 6
						End If
						' With PagoVigencia "NO", an "S" period with 6 or more absences is set to
						' 6, not reduced. A "Q" period with 15 or more absences is set to 15 when
						' PagoConfianza holds. Otherwise absences are subtracted, so an "S" period
						' at 6 with 2 absences ends at 4.
						If gPARAMS02.PagoVigencia = "NO" Then
							'@2012.07.25
							If Mid(pe.Categoria.Trim, 1, 1) = "S" And faux2 >= 6 Then
								.Item("DVIG").Total = 6
							ElseIf Mid(pe.Categoria.Trim, 1, 1) = "Q" And faux2 >= 15 And gPARAMS02.PagoConfianza Then
								.Item("DVIG").Total = 15
							Else
								.Item("DVIG").Total -= faux2
							End If
						End If

						''	verificamos vacaciones que le afectan la vigencia
						Dim FechaInicial As DateTime
						Dim FechaFinal As DateTime

						' Type "A" uses the period's cut-off window, and any other value uses the
						' period's own start and end dates.
						If gPARAMS02.TipoCorteVacaciones = "A" Then
							FechaInicial = pe.FechaCorteInicial
							FechaFinal = pe.FechaCorteFinal
						Else
							FechaInicial = pe.FechaInicial
							FechaFinal = pe.FechaFinal
						End If

						' A last movement inside the window moves the window start forward to that
						' date.
						If tr.FechaUltimoMov >= FechaInicial And tr.FechaUltimoMov <= FechaFinal Then
							FechaInicial = tr.FechaUltimoMov
						End If


						' The filter compares fecha against day-first date strings quoted as text,
						' and also matches on the worker key and absence key 'V'.
						Dim expresion As String = "(CLAVE_TRABAJADOR = '" & tr.Clave.Trim & "') and (fecha >= '" & Format(FechaInicial, "dd/MM/yyyy") & "' and fecha <='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
						Dim dtrows As DataRow() = gdtVACACIONES.Select(expresion)
						Dim vacaciones As Integer = dtrows.Length


						' Clamps the result at zero. For example, in an "S" period with 5 worked
						' days, faux1 = 3 and faux2 = 4, the result is 5 − 3 − 4 = −2, which
						' becomes 0.
						If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0

					End If
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & tr.Clave.Trim & "): " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Resets SEPD to zero. Then, only when PagoVigencia is "NO" and DAUS is below 7, it writes one
	''' deduction concept per absence type with a count of at least 1, and finally recomputes DAUS
	''' from those counts.
	''' </summary>
	Public Function c_SEPD_SeptimoDia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim tr As CLS_TRABAJADORc

		Try
			With mTRABAJADOR
				tr = mTRABAJADOR

				With mCONCEPTOS
					Dim factor As Double = 1.16

					.Item("SEPD").Total = 0D

					Dim faux2

					If gPARAMS02.PagoVigencia = "NO" Then   '' @2013.08.19
						faux2 = .Item("DNOM").Total / 6
					Else
						faux2 = .Item("DVIG").Total / 6
					End If

					'' @2013.03.05
					.Item("SEPD").Cap1 = 0D
					.Item("SEPD").Total = 0D

					''@2010.01.18
					If gPARAMS02.PagoVigencia = "NO" And .Item("DAUS").Total < 7 Then

						Dim faux As Double

						' Each block follows the same pattern: days × factor, truncated to two
						' decimals, × SueldoDiario, negated. For example, 2 DIASF days give 2.32,
						' and with a daily wage of 300 this gives Total and Gravado of −696. Cap1
						' keeps the raw day count, and Exento is zero.
						If .Item("DIASF").Total >= 1 Then		'' @2013.08.19
							faux = .Item("DIASF").Total * factor
							faux = mTRABAJADOR.TruncaDecimalesDos(faux, 2)
							.Item("02A").Cap1 = .Item("DIASF").Total
							.Item("02A").Total = faux * mTRABAJADOR.SueldoDiario * -1
							.Item("02A").Exento = 0.0
							.Item("02A").Gravado = faux * mTRABAJADOR.SueldoDiario * -1
						End If

						If .Item("DIASJ").Total >= 1 Then		'' @2015.03.13
							faux = .Item("DIASJ").Total * factor
							faux = mTRABAJADOR.TruncaDecimalesDos(faux, 2)
							.Item("02L").Cap1 = .Item("DIASJ").Total
							.Item("02L").Total = faux * mTRABAJADOR.SueldoDiario * -1
							.Item("02L").Exento = 0.0
							.Item("02L").Gravado = faux * mTRABAJADOR.SueldoDiario * -1
						End If

						If .Item("DIASM").Total >= 1 Then		'' @2013.08.19
							faux = .Item("DIASM").Total * factor
							faux = mTRABAJADOR.TruncaDecimalesDos(faux, 2)
							.Item("02C").Cap1 = .Item("DIASM").Total
							.Item("02C").Total = faux * mTRABAJADOR.SueldoDiario * -1
							.Item("02C").Exento = 0.0
							.Item("02C").Gravado = faux * mTRABAJADOR.SueldoDiario * -1
						End If


						If .Item("DIAST").Total >= 1 Then		'' @2013.08.19
							faux = .Item("DIAST").Total * factor
							faux = mTRABAJADOR.TruncaDecimalesDos(faux, 2)
							.Item("02D").Cap1 = .Item("DIAST").Total
							.Item("02D").Total = faux * mTRABAJADOR.SueldoDiario * -1
							.Item("02D").Exento = 0.0
							.Item("02D").Gravado = faux * mTRABAJADOR.SueldoDiario * -1
						End If

						' DIASO days skip the factor and the truncation. For example, 2 days at a
						' daily wage of 300 give −600.
						If .Item("DIASO").Total >= 1 Then		'' @2015.03.13
							faux = .Item("DIASO").Total

							.Item("02E").Cap1 = .Item("DIASO").Total
							.Item("02E").Total = faux * mTRABAJADOR.SueldoDiario * -1
							.Item("02E").Exento = 0.0
							.Item("02E").Gravado = faux * mTRABAJADOR.SueldoDiario * -1
						End If

						If .Item("DIASP").Total >= 1 Then		'' @2013.08.19
							faux = .Item("DIASP").Total * factor
							faux = mTRABAJADOR.TruncaDecimalesDos(faux, 2)
							.Item("02F").Cap1 = .Item("DIASP").Total
							.Item("02F").Total = faux * mTRABAJADOR.SueldoDiario * -1
							.Item("02F").Exento = 0.0
							.Item("02F").Gravado = faux * mTRABAJADOR.SueldoDiario * -1
						End If

						If .Item("DIASR").Total >= 1 Then		'' @2013.08.19
							faux = .Item("DIASR").Total * factor
							faux = mTRABAJADOR.TruncaDecimalesDos(faux, 2)
							.Item("02G").Cap1 = .Item("DIASR").Total
							.Item("02G").Total = faux * mTRABAJADOR.SueldoDiario * -1
							.Item("02G").Exento = 0.0
							.Item("02G").Gravado = faux * mTRABAJADOR.SueldoDiario * -1
						End If

						If .Item("DIASS").Total >= 1 Then		'' @2013.08.19
							faux = .Item("DIASS").Total * factor
							faux = mTRABAJADOR.TruncaDecimalesDos(faux, 2)
							.Item("02H").Cap1 = .Item("DIASS").Total
							.Item("02H").Total = faux * mTRABAJADOR.SueldoDiario * -1
							.Item("02H").Exento = 0.0
							.Item("02H").Gravado = faux * mTRABAJADOR.SueldoDiario * -1
						End If

						If .Item("DIASC").Total >= 1 Then
							faux = .Item("DIASC").Total * factor
							faux = mTRABAJADOR.TruncaDecimalesDos(faux, 2)
							.Item("02I").Cap1 = .Item("DIASC").Total
							.Item("02I").Total = faux * mTRABAJADOR.SueldoDiario
							.Item("02I").Exento = 0.0
							.Item("02I").Gravado = faux * mTRABAJADOR.SueldoDiario * -1
						End If

						If .Item("DIASX").Total >= 1 Then
							faux = .Item("DIASX").Total * factor
							faux = mTRABAJADOR.TruncaDecimalesDos(faux, 2)
							.Item("02J").Cap1 = .Item("DIASX").Total
							.Item("02J").Total = faux * mTRABAJADOR.SueldoDiario
							.Item("02J").Exento = 0.0
							.Item("02J").Gravado = faux * mTRABAJADOR.SueldoDiario * -1
						End If

						' Because DAUS is unchanged inside the outer block, this condition holds
						' whenever it is reached. DAUS is overwritten with the sum of the absence
						' counts, including DIASJ, and later provisions read this value.
						If gPARAMS02.PagoVigencia = "NO" And .Item("DAUS").Total < 7 Then
							.Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + _
												   .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total + .Item("DIASJ").Total
						End If

					End If

				End With
			End With
		Catch ex As Exception
			MessageBox.Show("c_SEPD_SeptimoDia (" & tr.Clave.Trim & "): " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Fills DAUS from Cap1 when it is captured or nonzero, so a captured zero does give zero.
	''' Otherwise it uses the worker's absence days.
	''' </summary>
	Public Function c_DAUS_DiasAusentismos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try

			With mTRABAJADOR

				With mCONCEPTOS

					If .Item("DAUS").Cap1 <> 0D Or .Item("DAUS").Capturado Then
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
	''' <summary>
	''' Counts the worker's absence rows of type 'PE' dated inside the period, both ends inclusive,
	''' and stores the count in DPE. Each matching row counts as one day.
	''' </summary>
	Public Function c_DPE_DiasPermisoEspecial(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			With mTRABAJADOR
				With mCONCEPTOS
					With mPERIODO
						Dim faltas As Integer

						System.Diagnostics.Debug.WriteLine("FechaInicial : " & .FechaInicial & "   FechaFinal : " & .FechaFinal)

						Dim dt As DataTable

						' If no table comes back, faltas keeps its default of 0 and DPE is written
						' as 0.
						dt = mTRABAJADOR.GetAusentismos()
						If Not (dt Is Nothing) Then

							' DataTable.Select date literals between # signs are read month-first,
							' hence the MM/dd/yyyy format.
							Dim expresion As String = "(fecha_ausentismo>=#" & Format(.FechaInicial, "MM/dd/yyyy") & "#) AND " & _
													  "(fecha_ausentismo<=#" & Format(.FechaFinal, "MM/dd/yyyy") & "#) AND " & _
													  "(tipo_ausentismo IN ('PE'))"
							Dim dtrows As DataRow() = dt.Select(expresion)

							faltas = dtrows.Length
						End If

						System.Diagnostics.Debug.WriteLine("FechaInicial : " & .FechaInicial & "   FechaFinal : " & .FechaFinal & "  total: " & faltas)

						mCONCEPTOS.Item("DPE").Total = faltas

					End With
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
		End Try
	End Function
	Public Function c_DDESC_DiasDescanso(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			With mTRABAJADOR
				With mCONCEPTOS
					' Copies the worker's rest days with no capture override.
					.Item("DDESC").Total = mTRABAJADOR.DiasDescanso
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
		End Try
	End Function
	Public Function c_DINCAP_DiasIncapacidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			With mCONCEPTOS
				' Follows the same override rule as DAUS: a captured or nonzero Cap1 wins, even
				' when it is zero.
				If .Item("DINCAP").Cap1 <> 0D Or .Item("DINCAP").Capturado Then
					.Item("DINCAP").Total = .Item("DINCAP").Cap1
				Else
					.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Sums eight contribution components into PIMSP and also stores two of them separately in
	''' PROIV and PROCV. Each component is a salary × a day count × a percentage taken from the
	''' newest rate row.
	''' </summary>
	Public Function c_PIMSP_PROVISION_IMSS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				Dim salariominimo As Double
				' The concept's AplicaUma flag chooses which daily base amount scales the
				' thresholds and the capped components.
				salariominimo = IIf(.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
				' Two thresholds: 25 × base decides when the capped salary replaces the integrated
				' salary, and 3 × base is the floor above which EXCEDENTE applies.
				Dim sal316 As Double = salariominimo * 25
				Dim salmin = salariominimo * 3
				Dim rows As DataRow()
				Dim row As DataRow

				Dim ENF_ACC__ As Double     'porcentaje de enfermedades y accidentes
				Dim ENF_MAT__ As Double     'porcentaje de enfermedades y maternidad
				Dim INV_VIDA_ As Double     'porcentaje de invalidez y vida
				Dim CES_VEJE_ As Double     'porcentaje de cesantia y vejes
				Dim IVP_ As Double
				Dim GUARD_____ As Double    'porcentaje de guarderias y prestaciones sociales
				Dim IVST_ As Double
				Dim CVP_ As Double
				Dim APINF_ As Double

				' Takes the newest rate row dated no later than now. If there is none, every
				' percentage stays 0 and all components except RIESGO come out 0.
				rows = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
				If rows.Length > 0 Then
					row = rows(0)

					ENF_ACC__ = row("cfp")
					ENF_MAT__ = row("cpp")
					INV_VIDA_ = row("pdp")
					CES_VEJE_ = row("crpp")
					IVP_ = row("ivp")
					GUARD_____ = row("guard")
					IVST_ = row("ivst")
					' Null rate columns are read as 0.
					Dim RETIRO______ As Double = IIf(Not IsDBNull(row("retiro")), row("retiro"), 0)
					CVP_ = IIf(Not IsDBNull(row("cvp")), row("cvp"), 0)
					APINF_ = IIf(Not IsDBNull(row("APINF")), row("APINF"), 0)
				End If

				Dim PROCV As Double

				' fhi holds absence days and fim holds incapacity-type days (DINCAP, DIASM,
				' DIAST). Some components subtract only fim, and others subtract both.
				Dim fhi As Integer = .Item("DAUS").Total
				Dim fim As Integer = .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total

				' dbase is the paid-day total shared with the INFONAVIT provision.
				Dim dbase As Double = .Item("DNOM").Total + .Item("SEPD").Total + .Item("DVAC").Total + .Item("DPEND").Total + _
									  .Item("DIASC").Total + .Item("DIASZ").Total

				Dim RTRABAJO As Double

				' The work-risk percentage comes from the worker's first employer-registration
				' row, or 0 if the worker has none.
				rows = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
				If rows.Length > 0 Then
					row = rows(0)
					RTRABAJO = row("RIESGO_TRABAJO")
				Else
					RTRABAJO = 0.0
				End If

				' Uses the base amount rather than the integrated salary. For example, base 100,
				' dbase 7, fim 1 and a rate of 20 give 100 × 6 × 0.20 = 120.
				Dim MAT_PRIM As Double = salariominimo * (dbase - fim) * (ENF_ACC__ / 100)

				Dim EXCEDENTE As Double
				' Applies only to the integrated salary above 3 × base. For example, with base 100
				' and a salary of 500, (500 − 300) × 6 days × rate.
				If mTRABAJADOR.SueldoIntegrado > salmin Then
					EXCEDENTE = (mTRABAJADOR.SueldoIntegrado - salmin) * (dbase - fim) * (ENF_MAT__ / 100)
				Else
					EXCEDENTE = 0
				End If

				Dim INVALIDEZ As Double = mTRABAJADOR.SueldoIntegrado * (dbase - fim) * (INV_VIDA_ / 100)
				Dim CESANTIA As Double = mTRABAJADOR.SueldoIntegrado * (dbase - fim) * (CES_VEJE_ / 100)
				Dim RIESGO As Double = mTRABAJADOR.SueldoIntegrado * (dbase - (fhi + fim)) * (RTRABAJO / 100)

				Dim base As Double

				' At or above 25 × base, the salary is replaced by base × IVST_. Below that, the
				' integrated salary is used. PROCV follows the same rule.
				If mTRABAJADOR.SueldoIntegrado >= sal316 Then
					base = salariominimo * IVST_ * (dbase - (fhi + fim)) * (IVP_ / 100)
				Else
					base = mTRABAJADOR.SueldoIntegrado * (dbase - (fhi + fim)) * (IVP_ / 100)
				End If

				Dim GUARD As Double = mTRABAJADOR.SueldoIntegrado * (dbase - (fhi + fim)) * (GUARD_____ / 100)

				''@2016.03.30
				If mTRABAJADOR.SueldoIntegrado >= sal316 Then
					PROCV = salariominimo * IVST_ * (dbase - (fhi + fim)) * (CVP_ / 100)
					Dim aportei As Double = APINF_ / 100
				Else
					PROCV = mTRABAJADOR.SueldoIntegrado * (dbase - (fhi + fim)) * (CVP_ / 100)
					Dim sdi As Double = mTRABAJADOR.SueldoIntegrado
					Dim aportei As Double = APINF_ / 100
				End If
				' && @2016.03.30

				.Item("PROIV").Total = base
				' PROIV and PROCV hold these two components on their own, and they are also
				' included in the PIMSP total.
				.Item("PROCV").Total = PROCV

				.Item("PIMSP").Total = MAT_PRIM + _
									   EXCEDENTE + _
									   INVALIDEZ + _
									   CESANTIA + _
									   RIESGO + _
									   base + _
									   GUARD + _
									   PROCV
			End With
		Catch ex As Exception
			MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Computes PINFP as 5% of the integrated salary × (paid days − DAUS). For example, 400 × (7 −
	''' 1) × 0.05 = 120.
	''' </summary>
	Public Function c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mTRABAJADOR
				With mCONCEPTOS
					Dim ausentismo As Integer
					Dim dbase As Double

					ausentismo = .Item("DAUS").Total
					dbase = .Item("DNOM").Total + .Item("SEPD").Total + .Item("DVAC").Total + .Item("DPEND").Total + _
							.Item("DIASC").Total + .Item("DIASZ").Total

					.Item("PINFP").Total = (mTRABAJADOR.SueldoIntegrado * (dbase - ausentismo)) * 0.05#    '' @2015.03.30
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
		End Try
	End Function
	Public Function c_PROAG_PROVISION_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mTRABAJADOR
				With mCONCEPTOS
					' Completed years of service plus one, so hiring in December with a period
					' ending the next January gives 1.
					Dim i_Interval As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
					' Finds the entitlement row for the worker type and the seniority year. The
					' year is compared as a quoted string.
					Dim row As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & i_Interval & "'")
					Dim DiasAguinaldo As Double
					If row.Length > 0 Then
						' Annual days / 365 × (DNOM + DPEND + SEPD) × daily wage. For example, 15
						' days, 7 paid days and a wage of 300 give 15 / 365 × 7 × 300 ≈ 86.30.
						' With no matching row the provision is 0.
						DiasAguinaldo = (CType(row(0)("dias_aguinaldo"), Integer) / 365 * (.Item("DNOM").Total + .Item("DPEND").Total + .Item("SEPD").Total) * mTRABAJADOR.SueldoDiario)
					End If
					.Item("PROAG").Total = DiasAguinaldo
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Uses the same lookup and formula as PROAG but stores the result in AGUI.
	''' </summary>
	Public Function c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mTRABAJADOR
				With mCONCEPTOS
					Dim i_Interval As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
					Dim row As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & i_Interval & "'")
					Dim DiasAguinaldo As Double
					If row.Length > 0 Then
						DiasAguinaldo = (CType(row(0)("dias_aguinaldo"), Integer) / 365 * (.Item("DNOM").Total + .Item("DPEND").Total + .Item("SEPD").Total) * mTRABAJADOR.SueldoDiario)
					End If
					.Item("AGUI").Total = DiasAguinaldo
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Uses the same lookup as the bonus provisions, with the dias_vacaciones column instead.
	''' </summary>
	Public Function c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mTRABAJADOR
				With mCONCEPTOS
					Dim i_Interval As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
					Dim row As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & i_Interval & "'")
					Dim DiasVacaciones As Double
					If row.Length > 0 Then
						' For example, 12 days, 7 paid days and a wage of 300 give 12 / 365 × 7 ×
						' 300 ≈ 69.04. With no matching row PVAC is 0.
						DiasVacaciones = (CType(row(0)("dias_vacaciones"), Integer) / 365 * (.Item("DNOM").Total + .Item("DPEND").Total + .Item("SEPD").Total) * mTRABAJADOR.SueldoDiario)
					End If
					.Item("PVAC").Total = DiasVacaciones
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
		End Try
	End Function
#End Region

End Class
