' Runs the special payroll calculations for one employee per call, as the I_FORMULARIO entry
' points for savings-fund refund, profit sharing, a special period and two more runs. Each entry
' point first checks the employee's CalcularNomina flag, and most do nothing when it is false.
' Concept routines fill mCONCEPTOS first. The total routines run after them: perceptions, exempt
' and taxable amounts, deductions, and lastly the electronic payroll amount. Errors appear in a
' message box; three methods rethrow them and two do not.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports LORVAVEX.datos.Listas

Partial Public Class CLS_CRYSTAL_MELTANIA_507
	Implements I_FORMULARIO

    ''' <summary>
    ''' mSALDOS and mHORAsEXTRAS reach only the two refund routines; the combined savings-fund
    ''' concept runs after both shares and before any total.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            If Not mTRABAJADOR.CalcularNomina Then
                ' Exit Try jumps past every calculation, so nothing is written to mCONCEPTOS and
                ' the method returns normally.
                Exit Try '** NO SE CALCULA EL CONCEPTO A TRABAJADORES EVENTUALES, INACTIVOS, VACACIONISTA
            End If

            p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Totals run only after the concept routines above, and perceptions are totalled again
            ' after the taxable-income step.
            Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Deductions are totalled before the electronic payroll amount, which runs last.
            Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            ' Errors are shown and then passed on, so the caller learns that this employee
            ' failed.
            MessageBox.Show("CLS_CRYSTAL_MELTANIA_507.ProcesarCalculoFondoAhorro : " & ex.Message)
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' PTU days are computed before the PTU payment. The reglamento 86 withholding and alimony come
    ''' after perceptions and exempt amounts and before the deduction total.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            If mTRABAJADOR.CalcularNomina Then '' NO SE CALCULA EL CONCEPTO A TRABAJADORES EVENTUALES, INACTIVOS, VACACIONISTA

                Call c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                ' Unlike the other entry points, an employee whose flag is false is not just
                ' skipped; c_NO_CALCULADO_INCAPACITADO is called for them.
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_MELTANIA_507.ProcesarCalculoPTU : " & ex.Message)
            Throw
        End Try
    End Sub
	
	Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            '** NO SE CALCULA EL CONCEPTO A TRABAJADORES EVENTUALES, INACTIVOS, VACACIONISTA
            If Not mTRABAJADOR.CalcularNomina Then
                Exit Try
            End If

            ' Concept 29 is computed first, because its Reglamento value below decides which tax
            ' routine runs.
            p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Reglamento 80 takes the ISPT branch, 86 calls d_51x_REGLAMENTO_86_, and any other
            ' value computes no tax in this method.
            If mCONCEPTOS.Item("29").Reglamento = 80 Then
                ' Trim lets a padded table code still match "99". With that code the global
                ' ISPTProyectaPeriodo parameter chooses the routine; any other code uses
                ' d_51_ISPT_SegunTabla.
                If mPERIODO.Tabla_Ispt.Trim = "99" Then
                    ' A parameter value other than 1, 2 or 3 matches no Case, so no ISPT routine
                    ' runs.
                    Select Case MOD_GLOBAL.gPARAMS02.ISPTProyectaPeriodo
                    Case 1 : Call d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 2 : Call d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 3 : Call d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                    End Select
                Else
                    d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
            ElseIf mCONCEPTOS.Item("29").Reglamento = 86 Then
                d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
            ' Alimony runs after the tax step and before the deduction total.
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Only the flag is checked; no concept is calculated whether it is true or false.
    ''' </summary>
    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try
            '** NO SE CALCULA EL CONCEPTO A TRABAJADORES EVENTUALES, INACTIVOS, VACACIONISTA
            If Not mTRABAJADOR.CalcularNomina Then
                Exit Try
            End If

        Catch ex As Exception
            ' The error is shown but not rethrown, so the caller carries on as if the employee
            ' succeeded.
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub

    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            '** NO SE CALCULA EL CONCEPTO A TRABAJADORES EVENTUALES, INACTIVOS, VACACIONISTA
            If Not mTRABAJADOR.CalcularNomina Then
                Exit Try
            End If

        Catch ex As Exception
            ' As in ProcesarCalculoContingencia, the error is only shown and not passed on.
            Windows.Forms.MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub

End Class
