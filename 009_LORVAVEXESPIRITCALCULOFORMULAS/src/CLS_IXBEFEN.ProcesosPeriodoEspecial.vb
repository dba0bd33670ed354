' Implements the I_FORMULARIO calculation entry points for one worker in a period, as part of the
' partial class CLS_IXBEFEN. The special-period routine runs a fixed chain of concept steps in
' order: perception steps, then deduction steps, then computed totals, then two support-payment
' deductions, then the final deduction and electronic payroll steps. Every step receives the same
' worker, period and concept collection, so call order is the only sequencing between them. Option
' Strict Off allows late-bound calls and implicit narrowing in this file.
#Region "Option(s)"

Option Strict Off
Option Explicit On

#End Region 'Option(s)

#Region "Imports"

Imports LORVAVEX.ESPIRIT.CALCULO.I_FORMULARIO
Imports LORVAVEX.ESPIRIT.CALCULO.MODULO_MOVIMIENTOS
Imports LORVAVEX.ESPIRIT.CALCULO.MODULO_CONCEPTOS
Imports LORVAVEX.ESPIRIT.CALCULO.CLS_ISPT_EFECTIVO
Imports LORVAVEX.Namespace_GENERALES

#End Region 'Imports

Partial Public Class CLS_IXBEFEN
    Implements I_FORMULARIO

#Region "PROCEDIMIENTOS"

    ''' <summary>
    ''' The saldos and overtime collections reach only d_55A_PENSION_ALIMENTICIA2, and the annual
    ''' concepts reach only that step and d_51_ISPTSINSUBS_; all other steps work from the shared
    ''' concept collection alone.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial

        Try

            ' When the worker is not flagged for payroll calculation, the routine returns without
            ' running any step and without raising an error.
            If mTRABAJADOR.CalcularNomina = True Then

                Call p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call p_45A_ValesDespensaEspecial(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call p_45B_ValesEspecial(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call d_51_ISPTSINSUBS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                Call d_51B_AJUSTE_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call d_53D_ValesEspecial(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' These c_ steps are called only after every p_ step and the first four d_ steps
                ' have returned.
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call d_55A_PENSION_ALIMENTICIA2(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As System.Exception
            ' Any exception from a step skips every later step, but results from earlier steps
            ' stay. It shows a message box and then rethrows, so the caller learns that this
            ' worker's calculation did not finish.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " + ex.Message)
            Throw
        End Try

    End Sub

    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia

        Try

            If mTRABAJADOR.CalcularNomina = True Then

            End If

        Catch ex As System.Exception
            ' Unlike the special-period routine, this handler and the one in
            ' ProcesarCalculoEspecial2 only show the message and do not rethrow, so the caller
            ' gets no error.
            MessageBox.Show("ProcesarCalculoContingencia : " + ex.Message)
        End Try

    End Sub

    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2

        Try

            If mTRABAJADOR.CalcularNomina = True Then

            End If

        Catch ex As System.Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " + ex.Message)
        End Try

    End Sub

#End Region 'PROCEDIMIENTOS

End Class
