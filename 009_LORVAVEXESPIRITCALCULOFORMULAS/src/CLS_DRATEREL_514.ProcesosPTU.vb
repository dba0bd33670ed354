' Runs the payroll calculation for one worker in the special period kinds that I_FORMULARIO
' defines: profit sharing (PTU), special period, contingency and a second special kind. Each entry
' point checks the worker's CalcularNomina flag. It then calls concept routines in a fixed order
' on the shared mCONCEPTOS collection, so amounts set by earlier steps (earnings, exempt totals)
' are there for the later tax, deduction and net steps. Errors are shown in a message box; the
' first two entry points rethrow them and the last two do not.
Imports LORVAVEX.ESPIRIT.CALCULO.Herramientas


Partial Public Class CLS_DRATEREL_514
    Implements I_FORMULARIO

    ''' <summary>
    ''' The PTU payment concept is set before the earnings and exempt totals are added up, and those
    ''' totals come before the PTU tax step under reglamento 86. Alimony and the remaining
    ''' deductions follow, and the net and electronic-payroll steps run last.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            If mTRABAJADOR.CalcularNomina Then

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
                ' A worker who is not to be calculated still goes through this routine, unlike in
                ' the special-period entry point, which does nothing for such a worker.
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' The error is shown and passed on to the caller; the steps after the failing one
            ' are not run for this worker.
            MessageBox.Show("CLS_DRATEREL_514.ProcesarCalculoPTU : " & ex.Message)
            Throw
        End Try
    End Sub

    Public Sub ProcesarCalculoPeriodoEspecial(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina Then

                Call p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The tax routine depends on concept 29's Reglamento. With 80 the ISPT table path
                ' runs, with 86 d_51x_REGLAMENTO_86_ runs, and with any other value no tax step
                ' runs. Concept "29" must be present in the collection.
                If mCONCEPTOS("29").Reglamento = 80 Then
                    ' Trim lets a padded table code such as "99 " match. Under "99", an
                    ' ISPTProyectaPeriodo value other than 1, 2 or 3 runs no tax routine.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        Select Case gPARAMS02.ISPTProyectaPeriodo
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
                ElseIf mCONCEPTOS("29").Reglamento = 86 Then
                    Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If


                ' Runs after whichever tax branch was taken, so deductions can include the tax
                ' amount.
                Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
            Throw
        End Try
    End Sub

    Public Sub ProcesarCalculoContingencia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia

        Try
            If mTRABAJADOR.CalcularNomina Then

            End If
        Catch ex As Exception
            ' The exception is swallowed after the message, so the caller carries on with the next
            ' worker.
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub

    Public Sub ProcesarCalculoEspecial2(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            If mTRABAJADOR.CalcularNomina Then


            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try

    End Sub


End Class
