' Runs the special payroll types for one worker: savings-fund return, profit sharing (PTU), a
' special period and two further entry points. Each entry point checks the worker's CalcularNomina
' flag and then calls a fixed sequence of concept routines. These routines share the worker, the
' period and the concept collection, so each totals step reads the amounts that earlier steps left
' in mCONCEPTOS. The order is the same throughout: individual concepts are computed first, then
' perceptions, exempt and taxable totals, then deductions and finally the net and
' electronic-payroll step. Errors are shown in a message box; the first three entry points also
' pass them on to the caller.
Option Strict Off
Imports System.Math
Imports System.Windows.Forms
Imports Espiritnet.DAL
Imports Procnasa.ENTIDADES
Imports LORVAVEX.ESPIRIT.DATOS

Partial Public Class CLS_NASAF : Implements I_FORMULARIO

#Region "TIPOS DE NOMINAS ESPECIALES"
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            ' A worker with CalcularNomina false is skipped and no concept is written, whereas the
            ' PTU path records such workers through its Else branch.
            If Not mTRABAJADOR.CalcularNomina Then Exit Sub
            ' Both return routines run before p_44Z, which receives only the worker, the period
            ' and the concepts, so it works from the amounts those two have already stored in
            ' mCONCEPTOS.
            p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            ' The perceptions total is built here and built again after the taxable step, so the
            ' figure that deductions and net pay see is the one computed after c_PGR1 has run.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)  'ISPT ANUAL TOTALES
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' No deduction-specific tax routine is called on this path; the net step follows
            ' straight after the deductions total.
            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            ' An error stops this worker's run at the failing step, shows a message box and
            ' is passed on to the caller.
            MessageBox.Show("CLS_NASAF.ProcesarCalculoFondoAhorro : " & ex.Message)
            Throw
        End Try
    End Sub
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU

        Try
            ' The Else branch still calls a routine for workers who are not calculated, so those
            ' workers get an entry on the PTU run instead of being skipped silently.
            If mTRABAJADOR.CalcularNomina Then
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' PTU always uses the rule-86 tax routine. The special-period path, by contrast,
                ' chooses a tax routine from concept 29's settings.
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The two-percent step runs last, after the net step, and is called here and on
                ' the special-period path but not on the savings-fund path.
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_NASAF.ProcesarCalculoPTU : " & ex.Message)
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
            If Not mTRABAJADOR.CalcularNomina Then Exit Sub
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Concept "29" selects the tax method. A value of 80 uses the table or projection
            ' routines and 86 uses the rule-86 routine. Any other value runs no tax routine, and
            ' the flow goes on to the pension step.
            If mCONCEPTOS("29").Reglamento = 80 Then
                If mPERIODO.Tabla_Ispt.Trim = "99" Then
                    ' Only table code "99" (compared after trimming) consults the global
                    ' parameter. A parameter value other than 1, 2 or 3 matches no Case, so no tax
                    ' routine runs.
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1 : d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2 : d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3 : d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                    End Select
                Else
                    ' Any other table code computes tax directly from the period's own table.
                    d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

            ElseIf mCONCEPTOS("29").Reglamento = 86 Then
                d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
            ' The pension and deductions total come after whichever tax routine ran, so c_DEDU
            ' sums the deductions written by the steps above it.
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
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
            ' Unlike the three routines above, this handler shows the message without rethrowing,
            ' so the caller continues as though the call succeeded.
            If Not mTRABAJADOR.CalcularNomina Then Exit Sub


        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub
    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
               ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2

        Try
            ' This handler also shows the error without rethrowing it.
            If Not mTRABAJADOR.CalcularNomina Then Exit Sub

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub


#End Region
End Class
