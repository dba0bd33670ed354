' Runs the payroll formula steps for one employee, for a PTU run and for a special-period run.
' Each entry point checks the employee's CalcularNomina flag and then calls formula steps in a
' fixed order. Each step receives the same employee, period and concepts collection. The balances,
' overtime and annual-concept arguments are accepted but not passed to any step.
Imports LORVAVEX.ESPIRIT.LOGICA
Imports MINETRA.CORE
Imports System.Windows.Forms


Partial Public Class CLS_BRISATIX
#Disable Warning BC42105 ' La función no devuelve todas las rutas del código

    Implements I_FORMULARIO
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU

        Try

            ' When the flag is False, only c_NO_CALCULADO_INCAPACITADO runs in place of the whole
            ' formula chain.
            If mTRABAJADOR.CalcularNomina = True Then

                ' The three PTU steps run first, so the percepciones and exentos steps are called
                ' after them.
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31A_COMPENSACION_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'PERCEPCIONES
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                ' These two deduction steps run before c_DEDU_DEDUCCIONES_, which is called only
                ' after both of them.
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'FORMULAS CALCULADAS S/N
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' This is the last step of the PTU chain and runs after the electronic payroll
                ' step.
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else


                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            End If

        Catch ex As Exception
            ' Any exception ends the remaining steps for this employee. It is shown in a
            ' message box and rethrown, so the caller does not keep a partial payslip.
            MessageBox.Show("CLS_BRISATIX.ProcesarCalculoPTU : " & ex.Message)
            Throw
        End Try
    End Sub
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial

        Try

            ' When the flag is False, no step runs for this employee in this kind of period.
            If mTRABAJADOR.CalcularNomina = True Then

                'PERCEPCIONES
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Unlike the PTU chain, this chain adds c_PGR1_PERCEPCION_GRAVADA_ after exentos.
                ' It calls no PTU or individual deduction steps before c_DEDU_DEDUCCIONES_.
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)



                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else

            End If


        Catch ex As Exception
            ' As in the PTU run, an exception skips the remaining steps here and is
            ' shown and rethrown.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
            Throw
        End Try
    End Sub

    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia

        Try

            If mTRABAJADOR.CalcularNomina = True Then
            Else
            End If


        Catch ex As Exception
            ' Here the exception is only shown and not rethrown, so the caller goes on as if the
            ' call had succeeded.
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub
    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2

        Try

            If mTRABAJADOR.CalcularNomina = True Then
            Else


            End If


        Catch ex As Exception
            ' As in the contingency entry point, the exception is shown but not rethrown to the
            ' caller.
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub


#Enable Warning BC42105 ' La función no devuelve todas las rutas del código

End Class
