' Runs the per-worker calculation routines that this class provides through I_FORMULARIO. Each
' entry point gets one worker, the period and the concept collection, then calls a fixed series of
' steps that all read and write the same mCONCEPTOS, in the order shown. The PTU and
' special-period paths differ in which bonus and withholding steps they run; both end with the
' same deduction, net and two-percent steps. mSALDOS and mHORAsEXTRAS are never read in these
' methods, and mANUALES is passed only to the ISPT variants.
Imports LORVAVEX.ESPIRIT.CALCULO.CLS_FUNCIONES_CALCULO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_DRATEREL
    Implements I_FORMULARIO
#Region "PTU"
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            ' When CalcularNomina is false, no concept is computed; only
            ' c_NO_CALCULADO_INCAPACITADO runs for the worker.
            If mTRABAJADOR.CalcularNomina Then
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' This path always runs the reglamento 86 step and never checks concept 29's
                ' Reglamento, unlike ProcesarCalculoPeriodoEspecial.
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' An exception ends the worker's calculation at the failing step, and the steps after
            ' it are skipped. It is reported in a message box and rethrown.
            System.Windows.Forms.MessageBox.Show("CLS_DRATEREL.ProcesarCalculoPTU : " & ex.Message)
            Throw
        End Try
    End Sub
#End Region
#Region "Especial"
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            ' If CalcularNomina is false, this method computes nothing at all for the worker.
            If mTRABAJADOR.CalcularNomina Then
                Call p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' c_PGR1_PERCEPCION_GRAVADA_ runs only on this path, after the perception and
                ' exempt totals.
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Concept "29"'s Reglamento picks the withholding step: 80 goes to the ISPT
                ' variants and 86 to d_51x_REGLAMENTO_86_. For any other value, no d_51 step runs
                ' and control goes straight to d_55_PENSION_ALIMENTICIA_.
                If mCONCEPTOS("29").Reglamento = 80 Then
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        ' completo el mes en base a los dies dias que quedan
                        Select Case MOD_GLOBAL.gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                Call d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                Call d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                Call d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select
                    Else
                        ' When Tabla_Ispt is anything other than "99" after trimming, this single
                        ' variant is used, and it does not receive mANUALES.
                        Call d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                ElseIf mCONCEPTOS("29").Reglamento = 86 Then
                    Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                ' These closing steps run whichever withholding branch was taken, even when none
                ' was.
                Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
            ' The error is rethrown after the message, so the caller still sees it.
            Throw
        End Try
    End Sub
    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try
            ' The block is empty, so a call computes nothing. Any exception is only shown in a
            ' message box and is not rethrown.
            If mTRABAJADOR.CalcularNomina Then

            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub
    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            ' The block is empty, as in ProcesarCalculoContingencia. Errors are shown and not
            ' rethrown.
            If mTRABAJADOR.CalcularNomina Then

            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub
#End Region
End Class
