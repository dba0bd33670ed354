' Runs one worker's payroll calculation for PTU and special periods through the I_FORMULARIO entry
' points. Each entry point first checks mTRABAJADOR.CalcularNomina. It then calls a fixed sequence
' of concept routines, passing each the same worker, period and mCONCEPTOS collection. mSALDOS,
' mHORAsEXTRAS and mANUALES are accepted to match the interface signature but are not handed to
' any routine here. Any exception is caught per call and shown in a message box, so the caller's
' loop over workers keeps going.
Imports LORVAVEX.ESPIRIT.CALCULO.BASICO
Imports System.Math
Imports ADODB
Imports LORVAVEX.LOGICA.LCP
Imports SelteRo




Partial Public Class CLS_SOLTANEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' PTU run in a fixed order: PTU days, then the PTU payment and its compensation, then the
    ''' perception and exempt totals. After that come the Reglamento 86 deduction for PTU and
    ''' alimony, then the deduction total, the electronic payroll check and the two-percent step.
    ''' Because all routines share mCONCEPTOS, moving a call changes which concept values the later
    ''' routines see.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mSALDOS As CLS_SALDOS_COLLECTION,
                                          mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                          mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU


        Try
            If mTRABAJADOR.CalcularNomina Then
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
                ' Workers flagged as not to be calculated still get this single routine instead of
                ' the PTU sequence.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception
            ' The message is prefixed with class and method name so the failing entry point can be
            ' identified; the error is not rethrown.
            MessageBox.Show("CLS_SOLTANEX.ProcesarCalculoPTU : " + ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Special-period run computes only the totals: perceptions, exempt, taxable perception,
    ''' deductions and the electronic payroll check. No PTU-specific concepts are involved.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(mTRABAJADOR As CLS_TRABAJADORc,
                                  mPERIODO As CLS_PERIODO,
                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  mSALDOS As CLS_SALDOS_COLLECTION,
                                  mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                  mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try

            ' Unlike the PTU run, a worker with CalcularNomina false gets no routine at all here.
            If mTRABAJADOR.CalcularNomina Then
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            End If


        Catch ex As Exception
            ' The message carries only the method name, without the class prefix used in the PTU
            ' handler.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " + ex.Message)
        End Try

    End Sub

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
            ' Same catch-and-show handling as the other entry points; nothing is rethrown to the
            ' caller.
            MessageBox.Show("ProcesarCalculoContingencia : " + ex.Message)
        End Try


    End Sub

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
            ' Errors are reported with the method name and swallowed, matching the other entry
            ' points.
            MessageBox.Show("ProcesarCalculoEspecial2 : " + ex.Message)
        End Try

    End Sub


End Class
