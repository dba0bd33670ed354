' Runs the special payroll calculation types for one worker by calling this partial class's
' concept routines in a fixed order. Each public entry point, reached through I_FORMULARIO, reads
' the worker's CalcularNomina flag before it computes anything. The routines then fill mCONCEPTOS
' in turn. Earnings routines run before any tax routine, and tax runs before the deduction total
' and the net-pay step, so each later step finds the amounts earlier steps wrote. An exception
' stops the remaining steps and is shown in a message box instead of reaching the caller.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS


    Partial Public Class CLS_CRYSTAL_DRANORO_550
        Implements I_FORMULARIO
        ''4.4
        Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
            ' This is the only entry point here that passes the balances and overtime collections
            ' on, and only the two refund routines receive them.
            Try
                With mTRABAJADOR
                    ' A worker flagged not to be calculated is left untouched, with no concepts
                    ' computed; the PTU run, by contrast, records a not-calculated state before it
                    ' returns.
                    If Not .CalcularNomina Then
                        Return
                    End If

                    ' The worker's refund runs before the company's, and both run before any
                    ' total, so the totals below are taken after the refunded amounts are in the
                    ' collection.
                    Call p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' Perceptions are totalled once before the exempt and taxable steps and once
                    ' again after them, so the deduction and net-pay steps follow the latest pass.
                    Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' No tax routine runs in this path; after the second perception total, only
                    ' the deduction total and the net-pay step follow.
                    Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            Catch ex As System.Exception
                ' The exception is swallowed after the message, so the caller carries on as if the
                ' run had finished, with whatever concepts were already written.
                MessageBox.Show("CLS_IXLEDOR.ProcesarCalculoFondoAhorro : " & ex.Message)
            End Try

        End Sub
        ''4.4 
        Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                  ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
            ' The days routine runs first, then the payment, then the perception and exemption
            ' totals, which all come before the PTU tax routine and the deductions.
            Try
                With mTRABAJADOR
                    If Not .CalcularNomina Then
                        ' Unlike in the savings fund run, a worker not to be calculated still gets
                        ' this call before the return.
                        Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Return
                    End If
                    Call c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' The PTU variant of the rule-86 tax runs right after exemptions, with no
                    ' c_PGR1_PERCEPCION_GRAVADA_ step before it, unlike the other two runs that
                    ' compute tax.
                    Call d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Tax and pension are both computed before c_DEDU_DEDUCCIONES_, so both are in
                    ' place when the deduction total runs.
                    Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The two-percent routine runs last, after the net-pay step, in the same
                    ' position as in the special period run.
                    Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            Catch ex As System.Exception
                MessageBox.Show("CLS_IXLEDOR.ProcesarCalculoPTU : " & ex.Message)
            End Try

        End Sub

        ''4.4 
        Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                 ByVal mPERIODO As CLS_PERIODO, _
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                 ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial

            ' Concept 29 is computed by p_29_BONO_ and totalled, then concept 29's Reglamento
            ' picks the tax path.
            Try
                With mTRABAJADOR
                    ' Here the flag wraps the whole body, so a worker not to be calculated gets no
                    ' calls at all.
                    If .CalcularNomina Then
                        Call p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' Only Reglamento 80 or 86 leads to a tax routine; any other value skips
                        ' tax and goes straight to pension and deductions.
                        If mCONCEPTOS.Item("29").Reglamento = 80 Then
                            ' Trimming lets a padded code such as " 99 " count as "99", which
                            ' selects by the projection setting below; any other code uses
                            ' d_51_ISPT_SegunTabla.
                            If mPERIODO.Tabla_Ispt.Trim = "99" Then
                                ' Read from the global settings at call time: 1 calls d_51_ISPT_,
                                ' 2 calls d_51_ISPT_Proyecta, and 3 calls
                                ' d_51_ISPT_ProyectaSUBSMen with "N". Any other value computes no
                                ' tax. For example, Reglamento 80 with Tabla_Ispt "99 " and
                                ' setting 2 ends in d_51_ISPT_Proyecta.
                                Select Case MOD_GLOBAL.gPARAMS02.ISPTProyectaPeriodo
                                    Case 1
                                        Call d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                    Case 2
                                        Call d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                    Case 3
                                        Call d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                                End Select
                            Else
                                Call d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            End If
                        ElseIf mCONCEPTOS.Item("29").Reglamento = 86 Then
                            Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If

                        ' Reached after every tax path, including none, so a calculated worker
                        ' always gets the pension, deduction, net-pay and two-percent steps unless
                        ' an exception stops them.
                        Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                End With
            Catch ex As System.Exception
                MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
            End Try

        End Sub
        ''4.4 
        Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                 ByVal mPERIODO As CLS_PERIODO, _
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                 ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
            ' The flag is read but its branch is empty, so nothing is computed or written
            ' whichever value it has.
            Try
                With mTRABAJADOR
                    If .CalcularNomina Then
                        'hace cero, no tiene PTU
                    End If
                End With
            Catch ex As System.Exception
                MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
            End Try
        End Sub
        ''4.4 
        Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                     ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
            ' As in the contingency run, the check has an empty body and mCONCEPTOS is left as it
            ' was.
            Try
                With mTRABAJADOR
                    If .CalcularNomina Then
                        'hace cero, no tiene PTU
                    End If
                End With
            Catch ex As System.Exception
                MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
            End Try
        End Sub

    End Class

End Namespace
