' Runs one worker's payroll calculation for a special period as a fixed sequence of concept
' routines. Every routine shares the same mCONCEPTOS collection, so the call order decides which
' stored values each step can see. Concept "29" and the totals come first. Next comes a tax
' routine, chosen by concept "29"'s Reglamento, the period's Tabla_Ispt and a global parameter.
' The remaining deductions and final totals run last. Two more interface entry points check the
' same worker flag and report errors without passing them on.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL


Partial Public Class CLS_PM_PELRIRIO
    Implements I_FORMULARIO


    Public Sub ProcesarCalculoPeriodoEspecial(mTRABAJADOR As CLS_TRABAJADORc,
                                              mPERIODO As CLS_PERIODO,
                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              mSALDOS As CLS_SALDOS_COLLECTION,
                                              mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                              mANUALES As CLS_COLLECTION_CONCEPTOS) _
                                              Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try

            ' Workers whose CalcularNomina is False are skipped, and nothing is computed for them.
            If mTRABAJADOR.CalcularNomina Then

                ' Concept "29" is computed before the totals below, and its Reglamento later picks
                ' the tax branch.
                p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' These totals run after c_PERC_PERCEPCIONES_ on the same collection, so any value
                ' it stored is visible to them.
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' A Reglamento other than 80 or 86 runs no tax routine and goes straight to
                ' d_55_PENSION_ALIMENTICIA_.
                If mCONCEPTOS("29").Reglamento = 80 Then
                    ' Because of Trim, a padded code such as " 99 " still selects the
                    ' parameter-driven branch.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then

                        ' An ISPTProyectaPeriodo outside 1 to 3 matches no Case, so no tax routine
                        ' runs.
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1 : d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2 : d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3 : d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select
                    Else
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                ElseIf mCONCEPTOS("29").Reglamento = 86 Then
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If


                ' This runs after whichever tax branch was taken, or after none.
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If
        Catch ex As Exception
            ' An exception stops the remaining steps. It is shown in a message box and then
            ' passed on to the caller.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
            Throw
        End Try
    End Sub

    Public Sub ProcesarCalculoContingencia(mTRABAJADOR As CLS_TRABAJADORc,
                                           mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           mSALDOS As CLS_SALDOS_COLLECTION,
                                           mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                           mANUALES As CLS_COLLECTION_CONCEPTOS) _
                                           Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try
            If mTRABAJADOR.CalcularNomina Then
            End If
        Catch ex As Exception
            ' Unlike ProcesarCalculoPeriodoEspecial, the exception is only shown and not rethrown,
            ' so the caller carries on.
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub

    Public Sub ProcesarCalculoEspecial2(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        mSALDOS As CLS_SALDOS_COLLECTION,
                                        mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        mANUALES As CLS_COLLECTION_CONCEPTOS) _
                            Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try

            If mTRABAJADOR.CalcularNomina Then

            End If
        Catch ex As Exception
            ' As in ProcesarCalculoContingencia, the error is swallowed after the message box.
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try

    End Sub



End Class
