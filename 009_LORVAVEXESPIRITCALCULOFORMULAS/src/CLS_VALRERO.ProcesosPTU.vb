' Runs a fixed, ordered chain of per-worker calculation steps for each kind of special run this
' class exposes through I_FORMULARIO. Every entry point first checks mTRABAJADOR.CalcularNomina,
' then passes the same worker, period and mCONCEPTOS collection to each step in turn, so a later
' step sees whatever earlier steps left in that collection. Errors are shown in a message box
' tagged with the method name.
Option Strict Off
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO
Partial Public Class CLS_VALRERO
	Implements I_FORMULARIO
#Region "Procesos de Layout"
#Region "CLS_LAYOUTS"

	'Proceso de Calculos para el Layout de PTU
	Public Sub ProcesarCalculoPTU(mTRABAJADOR As CLS_TRABAJADORc,
								  mPERIODO As CLS_PERIODO,
								  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
								  mSALDOS As CLS_SALDOS_COLLECTION,
								  mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
								  mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
		Try
			' A worker whose CalcularNomina is False skips the whole chain and only goes through
			' c_NO_CALCULADO_INCAPACITADO.
			If mTRABAJADOR.CalcularNomina Then
				' Order matters here: the day and payment steps come before the perception and
				' exempt totals, and the specific deductions come before the c_DEDU_DEDUCCIONES_
				' total and the c_CHEQ_ step that follows it.
				c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				p_31A_COMPENSACION_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			Else
				c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			End If
		Catch ex As Exception
			' An exception in any step skips the remaining steps for this worker, is shown and
			' rethrown, so the caller does not keep the partial run.
			MessageBox.Show("CLS_VALRERO.ProcesarCalculoPTU : " + ex.Message)
			' A bare Throw rethrows the same exception object and keeps its original stack trace
			' for the caller.
			Throw
		End Try
	End Sub

	'Proceso para el PeriodoEspecial
	Public Sub ProcesarCalculoPeriodoEspecial(mTRABAJADOR As CLS_TRABAJADORc,
										  mPERIODO As CLS_PERIODO,
										  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
										  mSALDOS As CLS_SALDOS_COLLECTION,
										  mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
										  mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
		Try
			' There is no Else branch, so a worker with CalcularNomina False gets no steps at all
			' in this run.
			If mTRABAJADOR.CalcularNomina Then
				' This chain has no PTU-specific steps and adds c_PGR1_PERCEPCION_GRAVADA_ after
				' the perception and exempt totals.
				c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			End If
		Catch ex As Exception
			MessageBox.Show("ProcesarCalculoPeriodoEspecial : " + ex.Message)
			Throw
		End Try
	End Sub

	'Proceso para el Calculo de Contingencia
	Public Sub ProcesarCalculoContingencia(mTRABAJADOR As CLS_TRABAJADORc,
										   mPERIODO As CLS_PERIODO,
										   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
										   mSALDOS As CLS_SALDOS_COLLECTION,
										   mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
										   mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
		Try
			If mTRABAJADOR.CalcularNomina Then

			End If
		Catch ex As Exception
			' The exception is only shown here and does not reach the caller.
			MessageBox.Show("ProcesarCalculoContingencia : " + ex.Message)
		End Try
	End Sub

	'Proceso de Calculos de Nomina Especial 2
	Public Sub ProcesarCalculoEspecial2(mTRABAJADOR As CLS_TRABAJADORc,
										mPERIODO As CLS_PERIODO,
										mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
										mSALDOS As CLS_SALDOS_COLLECTION,
										mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
										mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
		Try
			If mTRABAJADOR.CalcularNomina Then

			End If
		Catch ex As Exception
			' As in the contingency method, the exception is only shown and does not reach the
			' caller.
			MessageBox.Show("ProcesarCalculoEspecial2 : " + ex.Message)
		End Try

	End Sub
#End Region
#End Region
End Class
