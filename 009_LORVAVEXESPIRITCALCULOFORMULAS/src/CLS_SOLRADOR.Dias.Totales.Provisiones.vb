' Computes one worker's day counts for the period and the employer provisions PIMSP, PINFP and
' PROAG, and splits concept 49 into exempt and taxed parts. Every function reads and writes Total
' and Cap1 of entries in the shared concepts collection, so each one sees whatever the others have
' already stored. For example, DNOM and SEPD read DVIG, DVAC and the absence totals, and the
' provisions read DNOM, DPEND, DAUS and DINCAP. Captured values (Capturado/Cap1) replace computed
' ones in several functions, and gPARAMS02 settings such as PagoVigencia pick between formulas.
' Each function catches its exception, shows it in a message box, and returns Nothing.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.PROCNASA.DATOS
Partial Public Class CLS_SOLRADOR
	Implements I_FORMULARIO
	
	''' <summary>
	''' DNOM is set in one of three ways: a captured value, a PagoVigencia "SI" formula, or a
	''' default formula. For ClaveTipoNomina "1" outside year-end, the default formula caps the
	''' result at 6. It reads DVIG, DVAC, SEPD, DIASC and the absence totals as they stand when it
	''' runs.
	''' </summary>
	Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		Dim vTRABAJADOR As CLS_TRABAJADORc
		Dim vPERIODO As CLS_PERIODO
		Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
		
		Dim vDESCANSOS As Double = 0
		Dim vINACTIVIDADES As Double = 0
		Dim vDOMINGO As Double = 0
		
		Try
			vTRABAJADOR = mTRABAJADOR
			vPERIODO = mPERIODO
			vCONCEPTOS = mCONCEPTOS
			
			
			' A captured DNOM also overwrites DVIG.Total with the same Cap1 value. It then returns
			' before the zero clamp at the end.
			If vCONCEPTOS("DNOM").Capturado Then
				vCONCEPTOS("DNOM").Total = vCONCEPTOS("DNOM").Cap1
				vCONCEPTOS("DVIG").Total = vCONCEPTOS("DNOM").Cap1
				Exit Function
			End If
			
			If gPARAMS02.PagoVigencia = "SI" Then
				vCONCEPTOS("DNOM").Total = vTRABAJADOR.DiasTrabajados - vCONCEPTOS("DVAC").Total
				vDOMINGO = vCONCEPTOS("DNOM").Total
				' Descansos and inactividades are still zero on this path, so DNOM =
				' DiasTrabajados - DVAC + SEPD. For example, 7 - 2 + 1 = 6.
				vCONCEPTOS("DNOM").Total = (vDOMINGO) - (vDESCANSOS + vINACTIVIDADES) + vCONCEPTOS("SEPD").Total
			Else
				
				' For payroll type "1" with more than six DVIG days outside year-end, the base is
				' fixed at 6 plus SEPD. Otherwise it is DiasTrabajados plus SEPD. Example: DVIG 7
				' and SEPD 1 give a base of 7.
				If vTRABAJADOR.ClaveTipoNomina.Trim = "1" And vCONCEPTOS("DVIG").Total > 6 And Not vPERIODO.IsAnioFin Then
					vDOMINGO = 6 + vCONCEPTOS("SEPD").Total
				Else
					vDOMINGO = vTRABAJADOR.DiasTrabajados + vCONCEPTOS("SEPD").Total
				End If
				
				
				' Only vacation and DIASC days are subtracted from the base. For example, base 7,
				' DVAC 2 and DIASC 0 leave DNOM at 5.
				vDESCANSOS = vCONCEPTOS("DVAC").Total + vCONCEPTOS("DIASC").Total
				
				vINACTIVIDADES = vCONCEPTOS("DIASF").Total + vCONCEPTOS("DINCAP").Total + vCONCEPTOS("DIASM").Total + vCONCEPTOS("DIAST").Total + vCONCEPTOS("DIASO").Total + vCONCEPTOS("DIASP").Total + vCONCEPTOS("DIASR").Total + vCONCEPTOS("DIASS").Total
				
				vCONCEPTOS("DNOM").Total = vDOMINGO - vDESCANSOS
				
				' This cap applies even when the base came from DiasTrabajados, so type "1" never
				' exceeds 6 days here outside year-end.
				If vTRABAJADOR.ClaveTipoNomina.Trim = "1" And vCONCEPTOS("DNOM").Total > 6 And Not vPERIODO.IsAnioFin Then
					vCONCEPTOS("DNOM").Total = 6
				End If
				
				If vCONCEPTOS("DNOM").Total < 0 Then vCONCEPTOS("DNOM").Total = 0
				
				' Each absence Total is copied into its Cap1, which keeps the days as they stand
				' before c_SEPD_SeptimoDia scales the Totals.
				vCONCEPTOS("DIASF").Cap1 = vCONCEPTOS("DIASF").Total
				vCONCEPTOS("DINCAP").Cap1 = vCONCEPTOS("DINCAP").Total
				vCONCEPTOS("DIASM").Cap1 = vCONCEPTOS("DIASM").Total
				vCONCEPTOS("DIAST").Cap1 = vCONCEPTOS("DIAST").Total
				vCONCEPTOS("DIASO").Cap1 = vCONCEPTOS("DIASO").Total
				vCONCEPTOS("DIASP").Cap1 = vCONCEPTOS("DIASP").Total
				vCONCEPTOS("DIASR").Cap1 = vCONCEPTOS("DIASR").Total
				vCONCEPTOS("DIASS").Cap1 = vCONCEPTOS("DIASS").Total
				' DAUS.Cap1 sums only five absence concepts and leaves out DINCAP, DIASM and
				' DIAST.
				vCONCEPTOS("DAUS").Cap1 = vCONCEPTOS("DIASF").Cap1 + vCONCEPTOS("DIASO").Cap1 + vCONCEPTOS("DIASP").Cap1 + vCONCEPTOS("DIASR").Cap1 + vCONCEPTOS("DIASS").Cap1
				vCONCEPTOS("DAUS").Total = vCONCEPTOS("DIASF").Total + vCONCEPTOS("DIASO").Total + vCONCEPTOS("DIASP").Total + vCONCEPTOS("DIASR").Total + vCONCEPTOS("DIASS").Total
				
				' DAUS.Total ends as the sum of all eight absence totals. It therefore exceeds
				' DAUS.Cap1 by DINCAP + DIASM + DIAST.
				vCONCEPTOS("DAUS").Total = vCONCEPTOS("DIASF").Total + vCONCEPTOS("DINCAP").Total + vCONCEPTOS("DIASM").Total + vCONCEPTOS("DIAST").Total + vCONCEPTOS("DIASO").Total + vCONCEPTOS("DIASP").Total + vCONCEPTOS("DIASR").Total + vCONCEPTOS("DIASS").Total
			End If
			If vCONCEPTOS("DNOM").Total < 0 Then vCONCEPTOS("DNOM").Total = 0
			
			Exit Function
			
		Catch ex As Exception
			MessageBox.Show("c_DNOM_DiasDeNomina(" & vTRABAJADOR.Clave.Trim & "): " & ex.Message)
		End Try
	End Function
	
	Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		Dim vTRABAJADOR As CLS_TRABAJADORc
		Dim vPERIODO As CLS_PERIODO
		Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
		
		Dim vDIAS_DEL_PERIODO As Integer
		Dim vLIMITE_EXCENTO As Double
		Dim vEXENTO49 As Double
		Dim vCLAVE As Object
		Try
			
			vTRABAJADOR = mTRABAJADOR
			vPERIODO = mPERIODO
			vCONCEPTOS = mCONCEPTOS
			
			' CInt rounds half to even. DNOM 6 plus DPEND 0.5 gives 6.5, which becomes 6 days.
			vDIAS_DEL_PERIODO = CInt(vCONCEPTOS("DNOM").Total + vCONCEPTOS("DPEND").Total)
			vLIMITE_EXCENTO = CDbl(GetSalarioMinimo_(vTRABAJADOR, vPERIODO)) * vDIAS_DEL_PERIODO
			' The limit is minimum wage times days, with the fraction dropped. For example, 100.5
			' × 7 = 703.5 becomes 703.
			vLIMITE_EXCENTO = Decimal.Truncate(vLIMITE_EXCENTO)
			
			' Each concept listed in ConceptosPrevisionSocial is added onto 49's existing Total,
			' which is not reset first.
			With vCONCEPTOS("49")
				For Each vCLAVE In gPARAMS02.ConceptosPrevisionSocial
					.Total = .Total + vCONCEPTOS.Item(vCLAVE).Total
				Next
			End With
			
			' The exempt part is the smaller of the total and the limit. A total of 900 with a
			' limit of 703 gives 703 exempt and 197 taxed; a total of 500 is fully exempt.
			vEXENTO49 = IIf(vCONCEPTOS("49").Total <= vLIMITE_EXCENTO, vCONCEPTOS("49").Total, vLIMITE_EXCENTO)
			vCONCEPTOS("EX49").Total = vEXENTO49
			' EXEN and PGR1 are accumulators: the exempt and taxed parts are added to whatever
			' they already hold.
			vCONCEPTOS("EXEN").Total = vCONCEPTOS("EXEN").Total + vCONCEPTOS("EX49").Total
			vCONCEPTOS("PGR1").Total = vCONCEPTOS("PGR1").Total + (vCONCEPTOS("49").Total - vCONCEPTOS("EX49").Total)
			vCONCEPTOS("49").Exento = vEXENTO49
			vCONCEPTOS("49").Gravado = vCONCEPTOS("49").Total - vCONCEPTOS("49").Exento
			
			Exit Function
			
		Catch ex As Exception
			MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
		End Try
	End Function
	
	Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
		Try
			Dim vTRABAJADOR As CLS_TRABAJADORc
			Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
			Dim vTOTAL As Integer
			
			vTRABAJADOR = mTRABAJADOR
			vCONCEPTOS = mCONCEPTOS
			
			' A captured DVAC with Cap1 of zero leaves Total unchanged. An uncaptured worker value
			' is applied only when positive, otherwise Total is left as it was.
			If vCONCEPTOS("DVAC").Capturado Then
				If vCONCEPTOS("DVAC").Cap1 <> 0 Then
					vCONCEPTOS("DVAC").Total = vCONCEPTOS("DVAC").Cap1
				End If
			Else
				vTOTAL = vTRABAJADOR.DiasVacaciones
				If vTOTAL > 0 Then vCONCEPTOS("DVAC").Total = vTOTAL
			End If
			Exit Function
			
		Catch ex As Exception
			MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
		End Try
	End Function
	
	''' <summary>
	''' DVIG is either the captured Cap1 or DiasTrabajados minus rest-type days, clamped at zero.
	''' When PagoVigencia is "NO", type "2" can be forced to 15.
	''' </summary>
	Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		Dim vTRABAJADOR As CLS_TRABAJADORc
		Dim vPERIODO As CLS_PERIODO
		Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
		
		Dim vDESCANSOS As Double
		Dim vINACTIVIDADES As Double
		
		Try
			vTRABAJADOR = mTRABAJADOR
			vPERIODO = mPERIODO
			vCONCEPTOS = mCONCEPTOS
			
			vDESCANSOS = 0
			vINACTIVIDADES = 0
			
			If vCONCEPTOS("DVIG").Capturado Then
				vCONCEPTOS("DVIG").Total = vCONCEPTOS("DVIG").Cap1
				Exit Function
			End If
			
			' Vacation, DIASC, DDESC and DPXP days are subtracted. For example, 7 worked days with
			' DVAC 1 and DDESC 1 give DVIG 5.
			vDESCANSOS = vCONCEPTOS("DVAC").Total + vCONCEPTOS("DIASC").Total + vCONCEPTOS("DDESC").Total + vCONCEPTOS("DPXP").Total
			
			vINACTIVIDADES = vCONCEPTOS("DIASF").Total + vCONCEPTOS("DINCAP").Total + vCONCEPTOS("DIASM").Total + vCONCEPTOS("DIAST").Total + vCONCEPTOS("DIASO").Total + vCONCEPTOS("DIASP").Total + vCONCEPTOS("DIASR").Total + vCONCEPTOS("DIASS").Total
			
			vCONCEPTOS("DVIG").Total = vTRABAJADOR.DiasTrabajados - (vDESCANSOS)
			
			' For payroll type "2" with 15 or more inactivity days, DVIG is set to 15, replacing
			' the subtraction result.
			If gPARAMS02.PagoVigencia = "NO" Then
				If vTRABAJADOR.ClaveTipoNomina.Trim = "1" And vINACTIVIDADES >= 6 And Not vPERIODO.IsAnioFin Then
					
				ElseIf vTRABAJADOR.ClaveTipoNomina.Trim = "2" And vINACTIVIDADES >= 15 Then
					vCONCEPTOS("DVIG").Total = 15
				End If
				
			End If
			
			If vCONCEPTOS("DVIG").Total < 0 Then vCONCEPTOS("DVIG").Total = 0
			
			Exit Function
			
		Catch ex As Exception
			MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & vTRABAJADOR.Clave.Trim & "): " & ex.Message)
		End Try
	End Function
	
	Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		Dim vTRABAJADOR As CLS_TRABAJADORc
		Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
		
		Try
			vTRABAJADOR = mTRABAJADOR
			vCONCEPTOS = mCONCEPTOS
			
			' Cap1 derives from DNOM and Total from DVIG, one sixth each. DVIG 6 gives SEPD 1, and
			' DNOM 3 gives Cap1 0.5.
			vCONCEPTOS("SEPD").Cap1 = vCONCEPTOS("DNOM").Total / 6
			vCONCEPTOS("SEPD").Total = vCONCEPTOS("DVIG").Total / 6
			
			' Each listed absence of at least one day is scaled by 1.1666, and smaller values
			' become 0. For example, 3 becomes 3.4998 and 0.5 becomes 0. DINCAP is not scaled but
			' is still included in the new DAUS sum.
			If gPARAMS02.PagoVigencia = "NO" And vCONCEPTOS("DAUS").Total < 7 Then
				vCONCEPTOS("DIASF").Total = IIf(vCONCEPTOS("DIASF").Total >= 1, vCONCEPTOS("DIASF").Total * 1.1666, 0)
				vCONCEPTOS("DIASM").Total = IIf(vCONCEPTOS("DIASM").Total >= 1, vCONCEPTOS("DIASM").Total * 1.1666, 0)
				vCONCEPTOS("DIAST").Total = IIf(vCONCEPTOS("DIAST").Total >= 1, vCONCEPTOS("DIAST").Total * 1.1666, 0)
				vCONCEPTOS("DIASO").Total = IIf(vCONCEPTOS("DIASO").Total >= 1, vCONCEPTOS("DIASO").Total * 1.1666, 0)
				vCONCEPTOS("DIASP").Total = IIf(vCONCEPTOS("DIASP").Total >= 1, vCONCEPTOS("DIASP").Total * 1.1666, 0)
				vCONCEPTOS("DIASR").Total = IIf(vCONCEPTOS("DIASR").Total >= 1, vCONCEPTOS("DIASR").Total * 1.1666, 0)
				vCONCEPTOS("DIASS").Total = IIf(vCONCEPTOS("DIASS").Total >= 1, vCONCEPTOS("DIASS").Total * 1.1666, 0)
				vCONCEPTOS("DIASC").Total = IIf(vCONCEPTOS("DIASC").Total >= 1, vCONCEPTOS("DIASC").Total * 1.1666, 0)
				vCONCEPTOS("DDESC").Total = IIf(vCONCEPTOS("DDESC").Total >= 1, vCONCEPTOS("DDESC").Total * 1.1666, 0)
				vCONCEPTOS("DIASX").Total = IIf(vCONCEPTOS("DIASX").Total >= 1, vCONCEPTOS("DIASX").Total * 1.1666, 0)
				vCONCEPTOS("DAUS").Total = vCONCEPTOS("DIASF").Total + vCONCEPTOS("DINCAP").Total + vCONCEPTOS("DIASM").Total + vCONCEPTOS("DIAST").Total + vCONCEPTOS("DIASO").Total + vCONCEPTOS("DIASP").Total + vCONCEPTOS("DIASR").Total + vCONCEPTOS("DIASS").Total
			Else
				' In every other case DAUS is forced to 7, and the IMSS and INFONAVIT provisions
				' later subtract that from the period days.
				vCONCEPTOS("DAUS").Total = 7
			End If
			Exit Function
			
		Catch ex As Exception
			MessageBox.Show("c_SEPD_SeptimoDia (" & vTRABAJADOR.Clave.Trim & "): " & ex.Message)
		End Try
	End Function
	
	Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
		Try
			Dim vTRABAJADOR As CLS_TRABAJADORc
			Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
			
			vTRABAJADOR = mTRABAJADOR
			vCONCEPTOS = mCONCEPTOS
			
			' A non-zero Cap1 counts even when the concept is not marked captured. A captured zero
			' forces DAUS to 0.
			If vCONCEPTOS("DAUS").Cap1 <> 0 Or vCONCEPTOS("DAUS").Capturado Then
				vCONCEPTOS("DAUS").Total = vCONCEPTOS("DAUS").Cap1
			Else
				vCONCEPTOS("DAUS").Total = vTRABAJADOR.DiasAusentismo
			End If
			Exit Function
			
		Catch ex As Exception
			MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
		End Try
	End Function
	
	Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
		Dim vTRABAJADOR As CLS_TRABAJADORc
		Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
		Dim vPERIODO As CLS_PERIODO
		Dim vTABLA As DataTable
		Dim vSELECT As String
		Dim vTOTAL As Integer
		
		Try
			vTRABAJADOR = mTRABAJADOR
			vCONCEPTOS = mCONCEPTOS
			
			vPERIODO = mPERIODO
			
			System.Diagnostics.Debug.WriteLine("FechaInicial : " & vPERIODO.FechaInicial & "   FechaFinal : " & vPERIODO.FechaFinal)
			vTABLA = vTRABAJADOR.GetAusentismos
			' Without an absence table, vTOTAL keeps its default of 0 and DPE is set to 0.
			If Not vTABLA Is Nothing Then
				' The DataTable filter uses #-delimited MM/dd/yyyy dates, and both period ends are
				' inclusive. Each matching 'PE' row adds one day, so two rows on the same date
				' count twice.
				vSELECT = "(fecha_ausentismo>=#" & Format(vPERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(vPERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
				vTOTAL = vTABLA.Select(vSELECT).Length
			End If
			System.Diagnostics.Debug.WriteLine("FechaInicial : " & vPERIODO.FechaInicial & "   FechaFinal : " & vPERIODO.FechaFinal & "  total: " & vTOTAL)
			vCONCEPTOS("DPE").Total = vTOTAL
			
		Catch ex As Exception
			MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
		End Try
	End Function
	
	Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
		Try
			' The worker's rest days are copied with no capture check, so any captured DDESC value
			' is replaced.
			mCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso
			Exit Function
			
		Catch ex As Exception
			MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
		End Try
	End Function
	
	Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
		Try
			Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
			
			vCONCEPTOS = mCONCEPTOS
			
			' The same rule as DAUS applies: a non-zero or captured Cap1 wins, otherwise the
			' worker's incapacity days are used.
			If vCONCEPTOS("DINCAP").Cap1 <> 0 Or vCONCEPTOS("DINCAP").Capturado Then
				vCONCEPTOS("DINCAP").Total = vCONCEPTOS("DINCAP").Cap1
			Else
				vCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
			End If
			Exit Function
			
		Catch ex As Exception
			MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
		End Try
	End Function
	
	''' <summary>
	''' Builds the IMSS provision from the most recent rate row, the worker's risk rate and
	''' SueldoIntegrado. Day bases are reduced by incapacity and, for some components, by absences.
	''' PROIV and PROCV get two of the components, and PIMSP gets the sum of all eight.
	''' </summary>
	Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		
		Dim vPERIODO As CLS_PERIODO
		Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
		
		Dim vDATOSIMSS8 As DataRow()
		Dim vDATOS As DataRow
		
		Dim vSALARIO_MINIMO As Double
		Dim vLIMITE_SUPERIOR As Double
		Dim vLIMITE_INFERIOR As Double
		Dim vRIESGO_TRABAJO As Double
		Dim vCOUOTA_FIJA As Double
		Dim vPRESTACIONES_DINERO As Double
		Dim vINVALIDEZ_VIDA As Double
		Dim vRETIRO As Double
		Dim vIVRNC As Double
		Dim vIMSS_VIDA_CESANTIA As Double
		Dim vGUARDER_PRES_SOC As Double
		Dim vINVALIDEZ_VIDA_ESPECIE As Double
		Dim vGASTO_MEDICO_PENSIONADO As Double
		Dim vGASTO_MEDICO_PENSIONADO_BASE As Double
		Dim vCUOTA_PENSIONADO As Double
		Dim vCUOTA_PENSIONADO_MAYOR As Double
		Dim vLIMITE_VALIDADO_RV1 As Double
		Dim vLIMITE_VALIDADO_RV2 As Double
		
		Dim vDAUS As Integer
		Dim vINCAP As Integer
		Try
			
			vPERIODO = mPERIODO
			vCONCEPTOS = mCONCEPTOS
			
			vSALARIO_MINIMO = gPARAMS02.SalarioMinimoDf
			' The upper and lower thresholds are 25 and 3 times gPARAMS02.SalarioMinimoDf.
			vLIMITE_SUPERIOR = vSALARIO_MINIMO * 25
			vLIMITE_INFERIOR = vSALARIO_MINIMO * 3
			
			
			' Rows are sorted by FECHA descending, so the first row is the latest one not after
			' now. If no row matches, every rate stays 0 and only the risk-based component can be
			' non-zero.
			vDATOSIMSS8 = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
			If vDATOSIMSS8.Length > 0 Then
				vDATOS = vDATOSIMSS8(0)
				vCOUOTA_FIJA = vDATOS("cfp")
				vPRESTACIONES_DINERO = vDATOS("cpp")
				vGASTO_MEDICO_PENSIONADO_BASE = vDATOS("pdp")
				vINVALIDEZ_VIDA = vDATOS("crpp")
				vIVRNC = vDATOS("ivp")
				vGUARDER_PRES_SOC = vDATOS("guard")
				vINVALIDEZ_VIDA_ESPECIE = vDATOS("ivst")
				vRETIRO = IIf(Not IsDBNull(vDATOS("retiro")), vDATOS("retiro"), 0)
				vCUOTA_PENSIONADO = IIf(Not IsDBNull(vDATOS("cvp")), vDATOS("cvp"), 0)
				vCUOTA_PENSIONADO_MAYOR = IIf(Not IsDBNull(vDATOS("APINF")), vDATOS("APINF"), 0)
			End If
			
			'BUSCAR DIAS AUSENTISMOS
			vDAUS = CInt(vCONCEPTOS("DAUS").Total)
			'BUSCAR DIAS INCAPACIDAD
			vINCAP = CInt(vCONCEPTOS("DINCAP").Total)
			
			' The risk rate comes from the first registro patronal row for this worker's clave. It
			' is 0 when no row exists.
			vDATOSIMSS8 = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
			If vDATOSIMSS8.Length > 0 Then
				vDATOS = vDATOSIMSS8(0)
				vRIESGO_TRABAJO = vDATOS.Item("RIESGO_TRABAJO")
			Else
				vRIESGO_TRABAJO = 0.0
			End If
			
			
			' There are two day bases. Dias - INCAP is used for RV1, RV2, retiro and invalidez;
			' Dias - (INCAP + DAUS) is used for the rest. With Dias 7, INCAP 1 and DAUS 2, these
			' are 6 and 4.
			vLIMITE_VALIDADO_RV1 = vSALARIO_MINIMO * (vPERIODO.Dias - vINCAP) * (vCOUOTA_FIJA / 100)
			' RV2 is charged only on the wage above 3× minimum. With SueldoIntegrado 400 and
			' minimum 100, it is (400 - 300) × 6 days × rate%.
			If mTRABAJADOR.SueldoIntegrado > vLIMITE_INFERIOR Then
				vLIMITE_VALIDADO_RV2 = (mTRABAJADOR.SueldoIntegrado - vLIMITE_INFERIOR) * (vPERIODO.Dias - vINCAP) * (vPRESTACIONES_DINERO / 100)
			Else
				vLIMITE_VALIDADO_RV2 = 0
			End If
			
			vRETIRO = (mTRABAJADOR.SueldoIntegrado * (vPERIODO.Dias - vINCAP)) * (vGASTO_MEDICO_PENSIONADO_BASE / 100)
			vINVALIDEZ_VIDA = (mTRABAJADOR.SueldoIntegrado * (vPERIODO.Dias - vINCAP)) * (vINVALIDEZ_VIDA / 100)
			vIMSS_VIDA_CESANTIA = (mTRABAJADOR.SueldoIntegrado * (vPERIODO.Dias - (vINCAP + vDAUS))) * (vRIESGO_TRABAJO / 100)
			' At or above 25× minimum, the base becomes minimum wage times the "ivst" value
			' instead of SueldoIntegrado.
			If mTRABAJADOR.SueldoIntegrado >= vLIMITE_SUPERIOR Then
				vIVRNC = vSALARIO_MINIMO * vINVALIDEZ_VIDA_ESPECIE * (vPERIODO.Dias - (vINCAP + vDAUS)) * (vIVRNC / 100)
			Else
				vIVRNC = (mTRABAJADOR.SueldoIntegrado * (vPERIODO.Dias - (vINCAP + vDAUS))) * (vIVRNC / 100)
			End If
			vGUARDER_PRES_SOC = mTRABAJADOR.SueldoIntegrado * (vPERIODO.Dias - (vINCAP + vDAUS)) * (vGUARDER_PRES_SOC / 100)
			
			If mTRABAJADOR.SueldoIntegrado >= vLIMITE_SUPERIOR Then
				vGASTO_MEDICO_PENSIONADO = vSALARIO_MINIMO * vINVALIDEZ_VIDA_ESPECIE * (vPERIODO.Dias - (vINCAP + vDAUS)) * (vCUOTA_PENSIONADO / 100)
			Else
				vGASTO_MEDICO_PENSIONADO = mTRABAJADOR.SueldoIntegrado * (vPERIODO.Dias - (vINCAP + vDAUS)) * (vCUOTA_PENSIONADO / 100)
			End If
			' Components that come out negative, for example when INCAP + DAUS exceeds Dias, are
			' set to 0 before summing.
			vIVRNC = IIf(vIVRNC <= 0, 0, vIVRNC)
			vGASTO_MEDICO_PENSIONADO = IIf(vGASTO_MEDICO_PENSIONADO <= 0, 0, vGASTO_MEDICO_PENSIONADO)
			vLIMITE_VALIDADO_RV1 = IIf(vLIMITE_VALIDADO_RV1 <= 0, 0, vLIMITE_VALIDADO_RV1)
			vLIMITE_VALIDADO_RV2 = IIf(vLIMITE_VALIDADO_RV2 <= 0, 0, vLIMITE_VALIDADO_RV2)
			vRETIRO = IIf(vRETIRO <= 0, 0, vRETIRO)
			vINVALIDEZ_VIDA = IIf(vINVALIDEZ_VIDA <= 0, 0, vINVALIDEZ_VIDA)
			vIMSS_VIDA_CESANTIA = IIf(vIMSS_VIDA_CESANTIA <= 0, 0, vIMSS_VIDA_CESANTIA)
			vGUARDER_PRES_SOC = IIf(vGUARDER_PRES_SOC <= 0, 0, vGUARDER_PRES_SOC)
			
			vCONCEPTOS("PROIV").Total = vIVRNC
			vCONCEPTOS("PROCV").Total = vGASTO_MEDICO_PENSIONADO
			vCONCEPTOS("PIMSP").Total = vLIMITE_VALIDADO_RV1 + vLIMITE_VALIDADO_RV2 + vRETIRO + vINVALIDEZ_VIDA + vIMSS_VIDA_CESANTIA + vIVRNC + vGUARDER_PRES_SOC + vGASTO_MEDICO_PENSIONADO
			Exit Function
			
		Catch ex As Exception
			MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
		End Try
	End Function
	
	Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		Dim vTRABAJADOR As CLS_TRABAJADORc
		Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
		
		Dim vDIAS_AUS As Integer
		Try
			
			vTRABAJADOR = mTRABAJADOR
			vCONCEPTOS = mCONCEPTOS
			
			vDIAS_AUS = CInt(vCONCEPTOS("DAUS").Total)
			' The provision is 5% of SueldoIntegrado times the period days less absences. For
			' example, 500 × (7 - 1) × 0.05 = 150.
			vCONCEPTOS("PINFP").Total = (vTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - vDIAS_AUS)) * 0.05
			vCONCEPTOS("PINFP").Total = IIf(vCONCEPTOS("PINFP").Total <= 0, 0, vCONCEPTOS("PINFP").Total)
			
			Exit Function
			
		Catch ex As Exception
			MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
		End Try
	End Function
	
	Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
		
		Dim vTOTAL As Double
		Dim vANTIGUEDAD As Integer
		Dim vDAMONTOdbTIPOS() As DataRow
		Dim vDATOS As DataRow
		Try
			vCONCEPTOS = mCONCEPTOS
			
			' Completed years of service plus one: a hire in December with a period ending the next
			' January gives 0 + 1 = 1.
			vANTIGUEDAD = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
			' Days of aguinaldo come from the integration row matching the worker type and
			' antiguedad. With no match, vTOTAL stays 0 and PROAG is set to 0.
			vDAMONTOdbTIPOS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & vANTIGUEDAD & "'")
			If vDAMONTOdbTIPOS.Length > 0 Then
				vDATOS = vDAMONTOdbTIPOS(0)
				' The daily accrual is dias_aguinaldo / 365 times paid days times SueldoDiario.
				' For example, 15 / 365 × 7 × 300 ≈ 86.30.
				vTOTAL = CInt(vDATOS.Item("dias_aguinaldo")) / 365 * (vCONCEPTOS("DNOM").Total + vCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
			End If
			vCONCEPTOS("PROAG").Total = vTOTAL
			
			Exit Function
			
		Catch ex As Exception
			MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
		End Try
	End Function
End Class
