' Payroll runs for special periods, provided as the I_FORMULARIO entry points of this partial
' class. Each public method handles one kind of run. It acts only when the employee's
' CalcularNomina flag is True, and then calls the class's concept routines in a fixed order. First
' come the run-specific earnings, then the earning, exempt and taxable totals, then tax and other
' deductions, and last the net/electronic-payroll concept. The routines share state through the
' mCONCEPTOS collection, so each step reads values that earlier steps wrote. Exceptions are shown
' in a message box; the first three methods also rethrow them.
Imports LORVAVEX.ESPIRIT.CLASES
Imports LORVAVEX.ESPIRIT.PROCESOS

Partial Public Class CLS_CRYSTAL_CUN_034
	Implements I_FORMULARIO

	Public Sub ProcesarCalculoFondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
			mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
			mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
			mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
		Try
			' Employees whose CalcularNomina is False are skipped entirely here, with no else
			' branch.
			If mTRABAJADOR.CalcularNomina = True Then
				' The two p_44 routines run before any totals, so the totals computed below can
				' include their concepts.
				p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
				p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

				'v4.0.15.74 Estaba comentado.
				c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				' Runs after the deductions total so it works from completed earning and deduction
				' concepts.
				c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			End If
		Catch ex As Exception
			' Errors are shown and rethrown, so the caller does not keep a half-computed employee.
			System.Windows.Forms.MessageBox.Show("CLS_CRYSTAL_CUN_034.ProcesarCalculoFondoAhorro : " & ex.Message)
			' A bare Throw rethrows the original exception with its stack trace intact.
			Throw
		End Try
	End Sub


	Public Sub ProcesarCalculoPTU(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
			mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
			mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
			mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
		Try
			If mTRABAJADOR.CalcularNomina = True Then
				c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				' The payment routine runs after the days concept c_DPTU has been filled in.
				p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

				p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

				c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

				' The Reglamento 86 tax routine runs only after the earning and exempt totals for
				' this run exist.
				d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

				'v4.3.20 06/Nov/2017	Agrega PA en PTU.
				d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

				c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			Else
				' Only this method gives non-calculated employees a separate routine instead of
				' leaving them untouched.
				c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			End If
		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("CLS_CRYSTAL_CUN_034.ProcesarCalculoPTU : " & ex.Message)
			Throw
		End Try
	End Sub

	Public Sub ProcesarCalculoPeriodoEspecial(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
			mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
			mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
			mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
		Try
			If mTRABAJADOR.CalcularNomina = True Then
				p_01B_HonorariosAsimilables(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
				p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				' Concept "29"'s Reglamento picks the tax path: 80 uses the table or projection
				' routines, 86 uses d_51x_REGLAMENTO_86_, and any other value runs no tax routine.
				If mCONCEPTOS.Item("29").Reglamento = 80 Then
					If mPERIODO.Tabla_Ispt.Trim = "99" Then
						'v2.2.19 Agrego 26/Oct/2018
						Select Case MOD_GLOBAL.gPARAMS02.ISPTProyectaPeriodo
							Case 1
								d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
							Case 2
								d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
							Case 3
								d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
						End Select
					Else
						' Any table code other than "99", after trimming, goes here.
						d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					End If
				ElseIf mCONCEPTOS.Item("29").Reglamento = 86 Then
					d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				End If
				' Runs after the tax step, whichever branch was taken.
				d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			End If
		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
			Throw
		End Try
	End Sub

	Public Sub ProcesarCalculoContingencia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
			mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
			mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
			mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
		Try
			If mTRABAJADOR.CalcularNomina = True Then
			End If
		Catch ex As Exception
			' Here the error is shown but not rethrown, so the caller continues.
			System.Windows.Forms.MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
		End Try
	End Sub

	Public Sub ProcesarCalculoEspecial2(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
			mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
			mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
			mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
		Try
			If mTRABAJADOR.CalcularNomina = True Then
			End If
		Catch ex As Exception
			' Same handling as above: message only, no rethrow.
			System.Windows.Forms.MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
		End Try
	End Sub

End Class
