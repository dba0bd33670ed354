' Runs the payroll steps for one worker in the special run types of the I_FORMULARIO interface:
' year-end bonus (aguinaldo), savings fund, profit sharing (PTU) and special period. Each Procesar
' method first checks the worker's CalcularNomina flag. It then calls a fixed sequence of concept
' routines, passing every one the same worker, period and mCONCEPTOS collection, so each step
' works on the collection as the earlier steps left it. The order is the same in each: payment
' concepts first, then perception, exempt and taxable totals, then tax and deductions, with the
' electronic payroll step near the end. Only ProcesarCalculoAguinaldo passes an exception on to
' its caller; the others show it in a message box and return.
Imports System.Windows.Forms
Imports LORVAVEX.DATOS.ESPIRIT.DATOS

Partial Public Class CLS_DRYCLEAN : Implements I_FORMULARIO

    'Aguinaldo
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try
            ' A worker with CalcularNomina false gets only c_NO_CALCULADO_INCAPACITADO, and none
            ' of the calculation steps below run.
            If mTRABAJADOR.CalcularNomina Then
                ' Runs ahead of the totals and tax steps, which are given the same mCONCEPTOS and
                ' mANUALES it receives.
                Call p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The Reglamento value of concept "30" picks the tax path. With 80, the global
                ' ISPTProyectaPeriodo setting chooses the routine. With 86, d_51x_REGLAMENTO_86_
                ' runs. Any other value skips both, leaving only the annual adjustment. Example:
                ' Reglamento 80 with setting 3 runs d_51_ISPT_ProyectaSUBSMen.
                If mCONCEPTOS("30").Reglamento = 80 Then
                    Select Case LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.ISPTProyectaPeriodo
                        Case 1
                            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2
                            d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3
                            d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 4
                            d_51_ISPT_ProyectaDiasFijos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 5
                            d_51_ISPT_ProporcionInversa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        ' A setting outside 1 to 5 runs no tax routine for rule 80.
                        Case Else
                    End Select
                ElseIf mCONCEPTOS("30").Reglamento = 86 Then
                    Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                ' Runs on every path through the branch above, after whichever tax routine ran, if
                ' any.
                Call d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' A second pass of the perceptions total, after the tax, annual adjustment and
                ' pension steps, so it works on mCONCEPTOS as those steps left it.
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' Any failure stops the remaining steps for this worker. It is shown in a message
            ' box and passed on to the caller.
            MessageBox.Show("CLS_DRYCLEAN.ProcesarCalculoAguinaldo : " & ex.Message)
            ' Throw with no operand keeps the original stack trace for the caller.
            Throw
        End Try
    End Sub
    'Fondo Ahorro
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            ' Unlike the aguinaldo and PTU paths, a worker with CalcularNomina false gets no call
            ' at all here.
            If mTRABAJADOR.CalcularNomina Then
                ' Interest and the two fund refunds, for the worker and the company, come before
                ' p_44Z_LIQFAEMPTRAB_ and the totals. No tax, pension or two-percent step runs in
                ' this path.
                Call p_28_INTERESES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Perceptions are totalled both before and after the exempt and taxable steps.
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' The error is shown but not rethrown, so the call returns normally and the caller is
            ' not told that later steps were skipped.
            MessageBox.Show("CLS_DRYCLEAN.ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try
    End Sub
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            If mTRABAJADOR.CalcularNomina Then
                ' Payment and compensation concepts precede the totals. Tax here always goes
                ' through d_51x_REGLAMENTO_86_PTU_. This path has no Reglamento switch, no annual
                ' adjustment and no c_PGR1_PERCEPCION_GRAVADA_ step, unlike the bonus path.
                Call p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call p_31A_COMPENSACION_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_DRYCLEAN.ProcesarCalculoPTU : " & ex.Message)
        End Try
    End Sub
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina Then
                ' Runs only the total, deduction and electronic payroll steps; no concept is
                ' calculated before them.
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If
        Catch ex As Exception
            ' As in the other paths apart from the bonus, the exception is not passed on.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub
    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try
            If mTRABAJADOR.CalcularNomina Then
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub
    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            If mTRABAJADOR.CalcularNomina Then

            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub
End Class
