' Runs the per-worker payroll calculation for four kinds of run through the I_FORMULARIO
' interface: a PTU run, a special period run, a contingency run and a second special run. Each
' entry point first checks the worker's CalcularNomina flag and then calls the class's formula
' steps in a fixed order. Each step gets the same worker, period and concept collection. Only the
' PTU run passes the annual concepts on.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms

Partial Public Class CLS_BRISAVAN : Implements I_FORMULARIO
#Region "CALCULO NOMINAS"
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try

            ' Only workers flagged for calculation go through the formula chain; the others are
            ' sent to c_NO_CALCULADO_INCAPACITADO instead.
            If mTRABAJADOR.CalcularNomina Then
                p_25_GARANTIA_COMPENSAT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' mANUALES reaches only this ISPT step. It runs after the exempt step and before
                ' the PTU reglamento step and the totals.
                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Perception and deduction totals follow the tax steps here, with the electronic
                ' payroll, cash and two percent steps after them. Keep this order when adding a
                ' step, since every step works on the same concept collection.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' An error in any step skips every step after it and shows a message. The
            ' error is then passed on, so the caller knows that this worker's
            ' result is partial.
            System.Windows.Forms.MessageBox.Show("CLS_HYATTcc.ProcesarCalculoPTU : " & ex.Message)
            Throw
        End Try
    End Sub

    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial

        Try
            ' Unlike the PTU run, a worker not flagged for calculation gets no step at all here.
            If mTRABAJADOR.CalcularNomina Then
                ' Perceptions run first here, then exemptions and taxable perception, before
                ' deductions and the electronic payroll step. No tax or cash step runs in this
                ' period.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
            Throw
        End Try
    End Sub

    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try
            ' No step runs for either value of the flag, so the concepts are left as they were.
            If mTRABAJADOR.CalcularNomina Then
            End If
        Catch ex As Exception
            ' The message is shown without rethrowing, so the caller sees the run as finished.
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub

    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            ' This has the same shape as the contingency run: a flag check with no steps, and an
            ' error that is shown but not passed on.
            If mTRABAJADOR.CalcularNomina Then

            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub


#End Region

End Class
