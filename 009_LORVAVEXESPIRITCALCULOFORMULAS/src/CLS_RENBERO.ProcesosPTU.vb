' Runs the per-worker calculation routines for profit-sharing (PTU) payrolls and special-period
' payrolls, as CLS_RENBERO's part of I_FORMULARIO. Each entry point first checks the worker's
' CalcularNomina flag and then calls a fixed sequence of routines that all read and update the
' same mCONCEPTOS collection, so each step sees the amounts left by the steps before it. Errors
' are shown in a message box. The PTU and special-period paths rethrow them, while the contingency
' and second special paths only show them.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.CALCULOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_RENBERO : Implements I_FORMULARIO

#Region "Calculo NOMINA  (indispensable que exista la funcion ProcesarCalculo) "

    ' ----------------------------------------------------------------------------
    '    CALCULO PTU
    ' ----------------------------------------------------------------------------
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
                                Implements I_FORMULARIO.ProcesarCalculoPTU

        Try
            ' When CalcularNomina is false, no PTU amounts are computed and only
            ' c_NO_CALCULADO_INCAPACITADO runs for this worker.
            If mTRABAJADOR.CalcularNomina Then
                ' All steps work on the shared mCONCEPTOS, so moving a call changes the values
                ' that every later call reads.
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
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' The exception is shown and passed on, so the caller does not keep the partial
            ' results of the steps already run.
            MessageBox.Show("CLS_RENBERO.ProcesarCalculoPTU : " & ex.Message)
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Only this path passes mANUALES, mSALDOS and mHORAsEXTRAS on to routines. When CalcularNomina
    ''' is false nothing runs at all, unlike the PTU path.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
                                Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina Then
                Call p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The tax routine is chosen by the Reglamento value of concept "29", which must
                ' exist in mCONCEPTOS. For 80 the ISPT branch runs, for 86 d_51x_REGLAMENTO_86_
                ' runs, and any other value skips the tax step entirely.
                If mCONCEPTOS.Item("29").Reglamento = 80 Then
                    ' When the period's trimmed Tabla_Ispt is "99", the global ISPTProyectaPeriodo
                    ' setting picks one of three ISPT variants. Any value other than 1, 2 or 3
                    ' computes no tax, because the Select has no Case Else.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                Call d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                Call d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                ' This is the only variant that takes an extra argument, here the
                                ' flag "N".
                                Call d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select
                    Else
                        ' When the ISPT table is anything other than "99", the tax is taken
                        ' through d_51_ISPT_SegunTabla, which does not receive mANUALES.
                        Call d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                ElseIf mCONCEPTOS.Item("29").Reglamento = 86 Then
                    Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' These closing steps run whichever tax branch was taken, including none.
                Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' The same rethrow pattern as the PTU path applies, so a caller looping over workers
            ' must handle the exception.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
            Throw
        End Try

    End Sub

    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
                               Implements I_FORMULARIO.ProcesarCalculoContingencia

        Try
            ' The If body is empty, so a call with a worker to calculate changes nothing in
            ' mCONCEPTOS.
            If mTRABAJADOR.CalcularNomina Then

            End If

        Catch ex As Exception
            ' The exception is not rethrown here, so the caller carries on as if the call
            ' succeeded.
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try

    End Sub

    ' ----------------------------------------------------------------------------
    '    CALCULO especial TIPO PTU 2 
    ' ----------------------------------------------------------------------------
    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
                                Implements I_FORMULARIO.ProcesarCalculoEspecial2

        Try
            ' The body is empty, as in the contingency path, and any error is shown without being
            ' rethrown.
            If mTRABAJADOR.CalcularNomina Then

            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try

    End Sub

#End Region

End Class
