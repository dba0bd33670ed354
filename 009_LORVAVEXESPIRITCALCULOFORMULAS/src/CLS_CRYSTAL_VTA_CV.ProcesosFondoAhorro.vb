' Runs the formula steps of three special payroll runs for one worker: the savings fund refund,
' PTU profit sharing and a special period. Each run first checks the worker's CalcularNomina flag.
' It then calls the steps that produce earnings, then the perception and exempt steps, then tax
' and other deductions, and last the deduction and electronic payroll steps. The same mCONCEPTOS
' collection is handed to every step and is the state they share. The saldos, overtime and annual
' collections go only to the steps that take them.
Option Strict Off
Option Explicit On

Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_VTA_CV
    Implements I_FORMULARIO

    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                        ) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro

        ' An exception stops the remaining steps for this worker. The user sees the message, and
        ' it is rethrown, so the caller does not keep a half-computed worker.
        Try
            ' A worker with CalcularNomina off gets no step at all in this run. Unlike the PTU
            ' run, no not-calculated step is called for them.
            If mTRABAJADOR.CalcularNomina Then
                ' The worker part is refunded first, then the company part. These two are the only
                ' steps in this run that take the annual, saldos and overtime collections, and
                ' both come before any perception step.
                Call p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Perceptions are run a second time, after the taxable-perception step, so this
                ' total comes after that step and not only before it.
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                ' No ISPT or other tax step is called in this run. After the perceptions, only the
                ' deduction step and the electronic payroll step follow.
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_VTA_CV.ProcesarCalculoFondoAhorro : " & ex.Message)
            Throw
        End Try
    End Sub


    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
               ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
               ) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            ' A worker not flagged for calculation does not return empty-handed here; the Else
            ' branch below still runs a not-calculated step for them.
            If mTRABAJADOR.CalcularNomina = True Then

                ' PTU
                Call c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The PTU payment follows the PTU days step. CCT compensation comes after it, and
                ' all three precede the perception step.
                Call p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' PERCEPCIONES
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' DEDUCCIONES
                Call d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' As in the special period run, this step comes last, after the deduction and
                ' electronic payroll steps.
                Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                ' Only the PTU run calls a step for workers who are not calculated.
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_VTA_CV.ProcesarCalculoPTU : " & ex.Message)
            Throw
        End Try
    End Sub

    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                          ) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try


            If mTRABAJADOR.CalcularNomina Then

                Call p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' PERCEPCIONES
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Concept "29" is read by key from mCONCEPTOS. The rule-86 step runs only when its
                ' Reglamento is exactly 86; with any other value only the ISPT step below applies.
                If mCONCEPTOS("29").Reglamento = 86 Then
                    Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                'Tabla Especial99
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
                    ' Every table code other than 99 takes its ISPT from this table-based step,
                    ' whatever ISPTProyectaPeriodo holds.
                    Call d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If


                ' DEDUCCIONES
                Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                ' Responsibilities, the dentist discount and the officials-and-employees step run
                ' after the alimony step and before the deduction step.
                Call d_68_RESPONSABILIDADES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call d_68A_DESCUENTO_DENTISTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call d_72_FUNCIONARIOS_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial: " & ex.Message)
            Throw
        End Try
    End Sub

    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try
            If mTRABAJADOR.CalcularNomina Then
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub

    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                               ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2


        Try
            If mTRABAJADOR.CalcularNomina Then
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub

End Class
