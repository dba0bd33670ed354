' Four I_FORMULARIO entry points run a fixed sequence of calculation steps for one employee and
' one period, and only when the employee's CalcularNomina flag is True. Each step in a sequence
' gets the same mCONCEPTOS collection in turn. The PTU and special-period runs show a message box
' on error and rethrow the exception. The contingency and Especial2 runs do nothing in either
' branch.
Imports LORVAVEX.ESPIRIT.CALCULO.EXCEPCION
Imports Procnasa.v5.CalculoNomina
Imports MinetraLogic.v5
Imports Procnasa.v5

Partial Public Class CLS_CRYSTAL
    Implements I_FORMULARIO
    ''' <summary>
    ''' mSALDOS, mHORAsEXTRAS and mANUALES reach only the p_08A_CompensacionCCT step. Every other
    ''' step receives just the employee, the period and mCONCEPTOS.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU

        Try
            If mTRABAJADOR.CalcularNomina = True Then

                ' Both p_ steps run before any c_ or d_ step, so the later steps see mCONCEPTOS
                ' after these two have had it.
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The two d_ steps sit between the exemptions step and the deductions step.
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                ' A False flag still runs this one step, so the employee's concepts are not left
                ' untouched.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' Any exception ends the run for this employee at the failing step. Later steps are
            ' skipped; after the message box the exception is passed on to the caller.
            Windows.Forms.MessageBox.Show("CLS_CRYSTAL.ProcesarCalculoPTU : " & ex.Message)
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Here no p_ or d_ step runs, so mSALDOS, mHORAsEXTRAS and mANUALES go unused.
    ''' c_PGR1_PERCEPCION_GRAVADA_ is added between the exemptions and deductions steps. A False
    ''' flag runs nothing.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial

        Try
            If mTRABAJADOR.CalcularNomina = True Then

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            End If
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
            ' As in the PTU run, the caller still receives the exception after the message.
            Throw
        End Try


    End Sub
    ''' <summary>
    ''' The True branch is empty, so this run calculates nothing whatever the flag is.
    ''' </summary>
    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia

        Try
            If mTRABAJADOR.CalcularNomina = True Then

            End If
        Catch ex As Exception
            ' With no Throw here, an error such as a null mTRABAJADOR shows a message and the
            ' caller then sees a normal return.
            Windows.Forms.MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Like the contingency run, this run uses none of its collection parameters and performs no
    ''' calculation.
    ''' </summary>
    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2

        Try
            If mTRABAJADOR.CalcularNomina = True Then


            End If
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try


    End Sub


End Class
