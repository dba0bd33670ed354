' Runs the payroll formula steps for one worker in a fixed order for each kind of run. Each entry
' point implements a member of I_FORMULARIO and receives the worker, the period and shared
' collections that it passes on to the formula routines. The PTU run and the special-period run
' each call a chain of routines on the same mCONCEPTOS collection, with total and check steps
' placed after the steps they follow. The ISPT routine in the special-period run is chosen from
' the period's table and a global parameter.
Option Strict Off
Option Explicit On
Imports CORE_NOMINA.Recursos
Imports LORVAVEX.INVERT.TIPOS_ESPECIALES
Imports LORVAVEX.INVERT
Imports LORVAVEX.ESPIRIT.Recursos
Imports ESPIRIT.datos
Imports ESPIRIT.mom
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CLASES

Imports CORE_NOMINA.Formulas

Partial Public Class CLS_DISENO
    Implements I_FORMULARIO

#Region "PUBLICOS"

#End Region


#Region "REFENECIAS DE CODIGO"

#End Region

#Region "PTU"

    ''' <summary>
    ''' Workers with CalcularNomina set get the full PTU chain. Only p_31_PTU_PAGO_ and
    ''' c_PERC_PERCEPCIONES_ also receive mANUALES. The chain runs in order, starting with the PTU
    ''' day and payment steps, then the percepciones, exempt and taxed totals, then the deduction
    ''' steps, the check step and c_DOS_POR_CIENTO_SN_ last.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try

            If mTRABAJADOR.CalcularNomina Then
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_31A_COMPENSACION_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                ' Workers without CalcularNomina get only this routine, not the PTU chain.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' Errors are shown and then rethrown, so the caller learns the run failed.
            ' Steps after the failing one are skipped for this worker.
            MessageBox.Show("CLS_DISENO.ProcesarCalculoPTU : " & ex.Message)
            Throw
        End Try

    End Sub
#End Region

#Region "ESPECIAL"


    ''' <summary>
    ''' Unlike the PTU run, there is no else branch, so a worker without CalcularNomina gets no
    ''' routine at all here.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try

            If mTRABAJADOR.CalcularNomina Then

                c_DVIG_DiasTrabajadosContingencia(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                ' The literal "N" is passed through as given to the salary routine.
                p_01C_Sueldo_Contingencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, "N")


                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Tabla_Ispt is trimmed before the compare, so " 99 " also matches. On a match,
                ' gPARAMS02.ISPTProyectaPeriodo picks the routine. For example, a value of 2 calls
                ' d_51_ISPT_Proyecta, and any value other than 1, 2 or 3 calls no ISPT routine.
                If mPERIODO.Tabla_Ispt.Trim = "99" Then


                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1
                            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2
                            d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3
                            d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        Case Else


                    End Select

                Else
                    ' Any other table value uses d_51_ISPT_SegunTabla, which does not receive
                    ' mANUALES.
                    d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If


                ' d_52_Imss and d_56_CreditoInfonavit are the only steps in this run that receive
                ' mSALDOS and mHORAsEXTRAS.
                d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                d_57A_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                ' The percepciones step runs a second time here, after the IMSS, Infonavit and
                ' FONACOT steps and before the deduction and check steps.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' As in the PTU run, the failure is shown and then rethrown. Steps after the failing one do not run
            ' for this worker.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
            Throw
        End Try

    End Sub
#End Region


    ''' <summary>
    ''' A null mTRABAJADOR throws on the CalcularNomina read. Unlike the PTU and special-period
    ''' runs, the catch only shows the message and does not rethrow, so the caller goes on.
    ''' </summary>
    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try

            If mTRABAJADOR.CalcularNomina Then
            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' This has the same shape as ProcesarCalculoContingencia: any error is shown in a message box
    ''' and is not passed to the caller.
    ''' </summary>
    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try

            If mTRABAJADOR.CalcularNomina Then
            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub
End Class
