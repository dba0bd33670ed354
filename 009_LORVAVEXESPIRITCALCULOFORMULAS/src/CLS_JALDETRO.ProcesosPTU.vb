' Implements, for the partial class CLS_JALDETRO, four special payroll-run entry points of the
' I_FORMULARIO contract: a profit-sharing (PTU) run, a special-period run, and two runs whose
' bodies call no steps. Every entry point first checks the worker's CalcularNomina flag, then
' calls a fixed sequence of step methods of the same class on one shared concept collection. Only
' the worker, period and concept collection reach the steps, so the saldo, overtime and annual
' collections have no effect here. The first two runs show a message and rethrow on failure, while
' the last two only show it.
Imports System.Windows.Forms
Imports NAGan = LORVAVEX.ESPIRIT
Imports NAGco = LORVAVEX.ESPIRIT.COMUN
Imports NAGcol = LORVAVEX.ESPIRIT.COLLECTION
Imports System.Math
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.ADO.clsDataManager
Imports LORVAVEX.ESPIRIT.ADO
Imports LORVAVEX.CORE
Imports LORVAVEX.DATA.LogicObjects
Imports LORVAVEX.EVRERA.Comun
Imports LORVAVEX.COMUN

Partial Public Class CLS_JALDETRO
    Implements I_FORMULARIO

    '=============================================================
    ' N O M I N A S    E S P E C I A L E S

    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try

            ' When the flag is set, the steps run strictly in the written order, each on the same
            ' mCONCEPTOS, so a step sees whatever the steps before it left in that collection.
            If (mTRABAJADOR.CalcularNomina) Then
                '==============================================================
                'Calculo Ley PTU
                '==============================================================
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
                ' Workers not flagged for calculation still get this one call in the PTU run,
                ' whereas the special-period run does nothing for them.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If
        Catch ex As Exception
            ' A failure is shown and passed on. The steps after the failing one are skipped for
            ' this worker, and results already written are not undone here.
            MessageBox.Show("CLS_JALDETRO.ProcesarCalculoPTU : " + ex.Message)
            ' Throw with no argument rethrows the same exception with its original stack trace, so
            ' the caller's handler sees which step failed.
            Throw
        End Try
    End Sub
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                              ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try

            ' Unlike the PTU run, this run has no Else branch, so workers not flagged are left
            ' untouched.
            If (mTRABAJADOR.CalcularNomina) Then
                '==============================================================
                'Calculo Nomina Periodo ESPECIAL de Aguinaldos
                '==============================================================
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' This step appears only in this run. The PTU run's d_51x_REGLAMENTO_86_PTU_,
                ' d_55_PENSION_ALIMENTICIA_ and c_DOS_POR_CIENTO_SN_ steps are not called here,
                ' while the other four steps are shared with it.
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' This is handled as in the profit-sharing run: a message, then the error is passed
            ' on, with the later steps skipped for this worker.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " + ex.Message)
            Throw
        End Try
    End Sub

    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try

            ' The flag is read, but the If has an empty body, so a call writes nothing for any
            ' worker.
            If (mTRABAJADOR.CalcularNomina) Then
            End If
        Catch ex As Exception
            ' The error is shown but not rethrown, so the caller gets no exception from this
            ' method, unlike the PTU and special-period runs.
            MessageBox.Show("ProcesarCalculoContingencia : " + ex.Message)
        End Try
    End Sub

    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try

            ' This has the same shape as ProcesarCalculoContingencia: a flag check with no steps
            ' behind it.
            If (mTRABAJADOR.CalcularNomina) Then
            End If
        Catch ex As Exception
            ' As in ProcesarCalculoContingencia, any exception ends at this message box and does
            ' not reach the caller.
            MessageBox.Show("ProcesarCalculoEspecial2 : " + ex.Message)
        End Try
    End Sub

End Class
