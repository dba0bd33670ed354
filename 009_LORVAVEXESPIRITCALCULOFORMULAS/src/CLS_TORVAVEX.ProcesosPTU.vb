Imports Nomina
Imports LORVAVEX.BaseDeDatos
Partial Public Class CLS_TORVAVEX : Implements I_FORMULARIO

    ''' <summary>
    ''' Runs the PTU payment for one employee. Every step works on the same mCONCEPTOS collection,
    ''' in the order listed: PTU days, payment and compensation first, then perceptions, exemptions,
    ''' deductions and the electronic payroll check.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(mTRABAJADOR As CLS_TRABAJADORc,
                                   mPERIODO As CLS_PERIODO,
                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               mSALDOS As CLS_SALDOS_COLLECTION,
                       mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                             mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try

            ' Employees not flagged for calculation are still recorded, as not calculated, rather
            ' than being left untouched.
            If mTRABAJADOR.CalcularNomina Then

                'DPTU   PTU
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' 31 PTU (PAGO )
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '31A Compensacion por PTU  (PAGO )
                p_31A_COMPENSACION_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                'PERC  PERCEPCONES
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'EXEN  EXENTOS NOMINA 85% CUANDO APLICA 
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'APARTADO d)   Aplica REPARTO AD HOC ò PTU  (EXENTO) CUANDO APLICA
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'APARTADO f) Aplica 55 Pension Alimenticia  (EXENTO) CUANDO APLICA
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'DEDU  DEDUCCIONES
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'CHEQ   CHECAR NOMINA ELECTRONICA
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'DOSP 2 % SN
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                'Si TRAER INCAPACITADO aqui NO SE PAGA 
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' The error is shown and then rethrown, so the caller does not see the run as finished. Steps
            ' after the failing one are skipped for this employee, and concepts set before it stay
            ' as written.
            MessageBox.Show("CLS_TORVAVEX.ProcesarCalculoPTU : " & ex.Message)
            Throw
        End Try

    End Sub

    Public Sub ProcesarCalculoPeriodoEspecial(mTRABAJADOR As CLS_TRABAJADORc,
                                   mPERIODO As CLS_PERIODO,
                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               mSALDOS As CLS_SALDOS_COLLECTION,
                       mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                             mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try

            ' Unlike the PTU run, an employee not flagged for calculation gets nothing here, not
            ' even a not-calculated mark.
            If mTRABAJADOR.CalcularNomina Then


                'PERC  PERCEPCONES
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'EXEN  EXENTOS
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The taxable perception step runs only in the special period, after exemptions
                ' and before deductions.
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'DEDU  DEDUCCIONES
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'CHEQ   CHECAR NOMINA ELECTRONICA
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception
            ' As in the PTU run, a failure is shown and then rethrown, and the remaining steps for this employee
            ' are skipped.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
            Throw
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
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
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
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub

End Class
