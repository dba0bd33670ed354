' Runs the payroll calculation steps for one worker, with one entry point of I_FORMULARIO per kind
' of period. Each entry point checks the worker's CalcularNomina flag. When the flag is set, it
' calls a fixed series of step methods, each given the same worker, period and concept collection.
' The steps share state only through that concept collection, so their order decides what each
' later step sees. The balance, overtime and annual collections are accepted by every entry point
' but are passed to no step here.
#Region "Imports"

Imports LORVAVEX.ESPIRIT.CALCULO.CALC
Imports LORVAVEX.ESPIRIT.CALCULO.LIQ
Imports System.Math
Imports System.Windows.Forms
#End Region

Partial Public Class CLS_PELBENEX
    Implements I_FORMULARIO


#Region "CALCULOS DE PTU"


    '*--------------------------------------------------------------*
    '*  CALCULOS DE PTU                                             *
    '*--------------------------------------------------------------*

    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        ' Any exception from a step ends the run for this worker. The remaining steps are skipped,
        ' and the error is shown in a message box and then passed to the caller.
        Try

            ' When CalcularNomina is false, none of the PTU steps run and only
            ' c_NO_CALCULADO_INCAPACITADO is applied to the concepts.
            If mTRABAJADOR.CalcularNomina Then

                ' All calls below act on the same mCONCEPTOS in this fixed order, so a step that
                ' reads a value another step writes must stay after it; c_DPTU_DIAS_PTU_ runs
                ' before the p_ payment and compensation steps.
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_31A_COMPENSACION_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' c_PERC_PERCEPCIONES_ and c_EXEN_EXENTOS_NOMINA_ run after both p_ steps and
                ' before the d_ steps, so they see the collection as the p_ steps left it.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' c_DEDU_DEDUCCIONES_ comes after both d_ steps, and c_CHEQ_NOMINA_ELECTRONICA_
                ' after it, so moving either above a d_ step changes what they see.
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else

                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception
            MessageBox.Show("CLS_PELBENEX.ProcesarCalculoPTU : " & ex.Message)
            Throw
        End Try
    End Sub

#End Region

#Region "CALCULOS PERIODO ESPECIAL"

    '*--------------------------------------------------------------*
    '*  CALCULOS PERIODO ESPECIAL                                   *
    '*--------------------------------------------------------------*
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        ' As in the PTU run, a failing step stops the remaining steps, is reported in a
        ' message box and is passed to the caller.
        Try

            ' There is no Else branch here, so a worker whose CalcularNomina is false gets no step
            ' at all and the concepts are left unchanged.
            If mTRABAJADOR.CalcularNomina Then

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' c_PGR1_PERCEPCION_GRAVADA_ is called only in this run, between the exempt step
                ' and the deductions step; the d_ steps and c_DOS_POR_CIENTO_SN_ of the PTU run
                ' are not called here.
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
            Throw
        End Try
    End Sub

#End Region

#Region "CALCULOS PERIODO CONTINGENCIA"

    '*--------------------------------------------------------------*
    '*  CALCULOS PERIODO CONTINGENCIA                               *
    '*--------------------------------------------------------------*
    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
        ' Here the catch shows the message but does not rethrow, so the caller continues after an
        ' error, unlike in the PTU and special runs.
        Try

            If mTRABAJADOR.CalcularNomina Then
            Else
            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub

#End Region

#Region "CALCULOS PERIODO ESPECIAL II"

    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                 ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        ' As in the contingency run, an exception is only shown and is not passed on to the
        ' caller.
        Try

            If mTRABAJADOR.CalcularNomina Then
            Else
            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub

#End Region


End Class
