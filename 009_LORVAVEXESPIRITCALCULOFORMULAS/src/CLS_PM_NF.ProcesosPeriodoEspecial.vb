' Computes a special-period payroll for one worker by running the concept routines in a fixed
' order on the shared concept collection, and only when the worker's CalcularNomina flag is True.
' The tax step runs after the taxable-perception routine and before the deduction routines. Which
' tax routine runs depends on the regulation of concept "29", the period's tax table code and a
' global parameter. The contingency and second special entry points check the same flag but leave
' the concepts untouched.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.DATOS
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.PERIODO
Imports Procesos.INVERT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_PM_NF
    Implements I_FORMULARIO

#Region "PERIODO ESPECIAL"
    Public Sub ProcesarCalculoPeriodoEspecial(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina = True Then
                '29 OTRAS_PERCEPCIONES
                p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'PERCEPCIONES
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'EXENTOS POR TIPO NOMINA
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'PERCEPCION_GRAVADA_
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' If the regulation is neither 80 nor 86, no tax routine runs and the flow goes
                ' straight to the concept 55 and deduction steps.
                If mCONCEPTOS.Item("29").Reglamento = 80 Then

                    ' The table code is trimmed, so a padded "99" still selects the
                    ' parameter-driven path. Any other code uses the table-based routine.
                    If mPERIODO.Tabla_Ispt.Trim() = "99" Then

                        ' The global parameter picks the tax variant. A value outside 1 to 3 falls
                        ' into the empty Case Else, so no tax is computed for this worker.
                        Select Case LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                            Case Else
                        End Select


                    Else
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If


                ElseIf mCONCEPTOS.Item("29").Reglamento = 86 Then
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                '55 PENSION_ALIMENTICIA_
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'DEDUCCIONES
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'cheq
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If
        Catch ex As Exception
            ' An exception skips every remaining step; it is shown and passed on to the caller.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
            ' A bare Throw rethrows the same exception object with its original stack trace.
            Throw
        End Try
    End Sub
#End Region

#Region "CONTINGENCIA "
    ''' <summary>
    ''' Only the flag check runs here, so the concept collection leaves this method unchanged.
    ''' </summary>
    Public Sub ProcesarCalculoContingencia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try
            If mTRABAJADOR.CalcularNomina = True Then

            End If
        Catch ex As Exception
            ' Unlike the special-period method, the error is shown but not rethrown, so the caller
            ' carries on as if the call succeeded.
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub
#End Region

#Region "ESPECIAL2"
    ''' <summary>
    ''' This has the same shape as the contingency method. It checks the flag, computes nothing, and
    ''' swallows any exception after showing it.
    ''' </summary>
    Public Sub ProcesarCalculoEspecial2(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            If mTRABAJADOR.CalcularNomina = True Then

            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub
#End Region

End Class
