' Runs the I_FORMULARIO payroll entry points for special calculation types, each acting only on
' workers whose CalcularNomina flag is set. Each entry point passes the same worker, period and
' concepts collection to a fixed series of concept routines, so later routines run against
' whatever earlier ones left in that collection. The special-period path chooses its tax routine
' from concept "29"'s Reglamento, the period's Tabla_Ispt and the global gPARAMS02 setting. Errors
' are shown in a message box; the PTU and special-period paths then rethrow, while the contingency
' and Especial2 paths keep the exception.
Imports Espirit_INVERT.MOD_ESPIRIT
Imports System.Math
Imports Configuration
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports Procnasa.DATOS.ORACLE
Imports MinetraCore
Imports System.Windows.Forms
Imports Calculos_INVERT.INVERT_CALCULO
Partial Public Class CLS_VELNOTRO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Workers with CalcularNomina false skip the PTU series entirely and get
    ''' c_NO_CALCULADO_INCAPACITADO instead.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            If mTRABAJADOR.CalcularNomina Then
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If


        Catch ex As Exception
            ' An error stops the remaining steps for this worker only. Steps already run keep
            ' their results, and the error is passed on to the caller.
            MessageBox.Show("CLS_VELNOTRO.ProcesarCalculoPTU : " & ex.Message)
            Throw
        End Try
    End Sub


    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        'Bono Velnotro
        Try
            ' There is no Else branch here, so a worker with CalcularNomina false gets no routine
            ' at all in this run.
            If mTRABAJADOR.CalcularNomina Then

                p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Only Reglamento values 80 and 86 trigger a tax routine; any other value runs no
                ' tax step, but pension and deductions below still run.
                If mCONCEPTOS("29").Reglamento = 80 Then
                    ' Trim lets a value stored with padding, such as " 99 ", still select this
                    ' branch.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        ' With ISPTProyectaPeriodo set to 2, d_51_ISPT_Proyecta runs; a value
                        ' outside 1 to 3 matches no Case, so no tax routine runs for this worker.
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1 'Ninguna opción no Proyecta y no suma mes anterior
                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2 'Proyecta TODO a FDP
                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3 'Proyecta el Sueldo(SUBS)
                                ' Only this variant takes the extra "N" argument besides the
                                ' annual concepts collection.
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select
                    Else
                        ' Any table other than "99" skips the gPARAMS02 setting and uses the
                        ' period's table routine, which does not receive mANUALES.
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                ElseIf mCONCEPTOS("29").Reglamento = 86 Then
                    'ISR del 86
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                ' Pension runs after whichever tax routine was chosen, and before the deductions
                ' and electronic payroll steps.
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception
            ' After the message, Throw passes the error up to the caller.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
            Throw
        End Try

    End Sub

    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try
            If mTRABAJADOR.CalcularNomina Then

            End If
        Catch ex As Exception
            ' The exception is shown but not rethrown, so the caller carries on as if the call
            ' succeeded.
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try

    End Sub

    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            If mTRABAJADOR.CalcularNomina Then

            End If
        Catch ex As Exception
            ' Errors are only shown here and are not passed on, unlike the PTU and special-period
            ' paths.
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try

    End Sub

End Class
