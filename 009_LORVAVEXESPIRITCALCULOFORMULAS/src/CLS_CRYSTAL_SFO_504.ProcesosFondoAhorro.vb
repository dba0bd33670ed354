' Implements the savings-fund, profit-sharing and special-period payroll entry points of
' I_FORMULARIO for CLS_CRYSTAL_SFO_504. Each entry point runs only when the worker's
' CalcularNomina flag is True. It then calls a fixed sequence of concept routines that share the
' worker, the period and the mCONCEPTOS collection. The c_ total and check routines come after the
' p_ and d_ concept routines, so they see the values those steps have already set. Exceptions are
' shown in a message box; the first three entry points rethrow them, and the last two do not.
Option Strict Off
Option Explicit On

Imports ADODB
Imports MINETRA_APPLICATION.CLS_CONEXIONc
Imports MINETRA_APPLICATION.CLS_APPLICATION
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_SFO_504
	Implements I_FORMULARIO
#Region "ProcesarCalculoFondoAhorro"
	''' <summary>
	''' mSALDOS, mHORAsEXTRAS and mANUALES reach only the two fund-return routines; the later
	''' summary routines receive just the worker, the period and the concepts.
	''' </summary>
	Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS as CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
		Try
			' A worker flagged False is skipped entirely here, with no fallback routine, unlike
			' ProcesarCalculoPTU.
			If mTRABAJADOR.CalcularNomina = True Then
				p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
				p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
				p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				' The totals run only after the three fund concepts are set, so that they include
				' them.
				c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			End If
		Catch Exc As System.Exception
			' The exception is shown and then rethrown, so the caller does not keep a
			' half-computed worker.
			MessageBox.Show("CLS_CRYSTAL_SFO_504.ProcesarCalculoFondoAhorro : " & Exc.Message)
			Throw
		End Try
	End Sub
#End Region
#Region "ProcesarCalculoPTU"
	Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS as CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
		Try
			If mTRABAJADOR.CalcularNomina = True Then
				' The days routine runs before p_31_PTU_PAGO_, so the payment step can read the
				' days result from the same collection.
				c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				' The PTU tax routine sits between the exempt total and the deductions total, so
				' the deductions total includes it.
				d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			Else 'NO_CALCULADO_INCAPACITADO
				' This is the only entry point in this class that does anything for a worker whose
				' CalcularNomina is not True.
				c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)	
			End If
		Catch Exc As System.Exception
			MessageBox.Show("CLS_CRYSTAL_SFO_504.ProcesarCalculoPTU : " & Exc.Message)
			Throw
		End Try
	End Sub
#End Region
#Region "ProcesarCalculoPeriodoEspecial"
	Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS as CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
		Try
			If mTRABAJADOR.CalcularNomina = True Then
				p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				' Concept "29" must exist in mCONCEPTOS. Its Reglamento picks the tax routine: 80
				' uses the table or the projection path, 86 uses d_51x_REGLAMENTO_86_, and any
				' other value computes no tax here.
				If mCONCEPTOS("29").Reglamento = 80 Then
					' Trim makes a stored value such as " 99 " match; any other table code goes to
					' d_51_ISPT_SegunTabla.
					If mPERIODO.Tabla_Ispt.Trim = "99" Then
						' Only the values 1, 2 and 3 are handled. For example, Reglamento 80,
						' table "99" and parameter 3 call d_51_ISPT_ProyectaSUBSMen with "N",
						' while parameter 0 calls no tax routine at all.
						Select Case gPARAMS02.ISPTProyectaPeriodo
							Case 1
								d_51_ISPT_(mTRABAJADOR,mPERIODO,mCONCEPTOS,mANUALES)
							Case 2
								d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
							Case 3
								d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR,mPERIODO, mCONCEPTOS, mANUALES, "N")
						End Select
					Else
						d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					End If
				Else If mCONCEPTOS("29").Reglamento = 86 Then
					d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				End If
				' Alimony and the deductions total follow the tax step, so they see whichever tax
				' result was written.
				d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			End If
		Catch Exc As System.Exception
			MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & Exc.Message)
			Throw
		End Try
	End Sub
#End Region
#Region "ProcesarCalculoContingencia"
	Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS as CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
		Try
			If mTRABAJADOR.CalcularNomina = True Then
			End If
		Catch Exc As System.Exception
			' The error is only shown and not rethrown, so the caller continues as if the call
			' succeeded.
			MessageBox.Show("ProcesarCalculoContingencia : " & Exc.Message)
		End Try
	End Sub
#End Region
#Region "ProcesarCalculoEspecial2"
	Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS as CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
		Try
			If mTRABAJADOR.CalcularNomina = True Then
			End If
		Catch Exc As System.Exception
			' As in ProcesarCalculoContingencia, the exception is shown but not passed on to the
			' caller.
			MessageBox.Show("ProcesarCalculoEspecial2 : " & Exc.Message)
		End Try
	End Sub
#End Region
End Class
