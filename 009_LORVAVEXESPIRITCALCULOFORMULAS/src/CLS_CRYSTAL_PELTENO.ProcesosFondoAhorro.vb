' Implements several I_FORMULARIO calculation modes for CLS_CRYSTAL_PELTENO: savings-fund refund,
' PTU, special period, contingency and a second special mode. Each mode receives the worker,
' period, concept, balance, overtime and annual collections, and does its work only when the
' worker's CalcularNomina flag is True. Within a mode the order of calls matters: specific concept
' routines (p_ and d_ prefixes) run first, then the c_ totalling routines, then deductions, with
' c_CHEQ_NOMINA_ELECTRONICA_ near the end. Every routine is handed the same mCONCEPTOS collection.
' Errors are shown in a message box, and three of the modes also rethrow them to the caller.
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_PELTENO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Savings-fund mode: runs the worker and company routines p_44 and p_44A, then the perception,
    ''' exempt and taxable totals, then deductions and the electronic payroll routine.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, _
                                          mPERIODO As CLS_PERIODO, _
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          mSALDOS As CLS_SALDOS_COLLECTION, _
                                          mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                          mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro

        Try
            ' When CalcularNomina is False nothing is calculated and the method returns without
            ' touching the concepts.
            If mTRABAJADOR.CalcularNomina = True Then '->> !!!!! MODIFICACION PARA PODER CALCULAR NOMINAS A TRABAJADORES QUE ESTEN DADOS DE BAJA
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' c_PERC_PERCEPCIONES_ runs a second time here, after PGR1 and just before
                ' deductions, so both totalling passes see the same collection.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_PELTENO.ProcesarCalculoFondoAhorro : " & ex.Message)
            ' A bare Throw rethrows the same exception with its original stack trace, after the
            ' message has been shown.
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' PTU mode: p_31_PTU_PAGO_ gets PTU days from c_DPTU first, then perceptions and exempts are
    ''' totalled before the regulation-86 PTU tax and the alimony deduction.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(mTRABAJADOR As CLS_TRABAJADORc, _
                          mPERIODO As CLS_PERIODO, _
                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          mSALDOS As CLS_SALDOS_COLLECTION, _
                          mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                          mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            If mTRABAJADOR.CalcularNomina = True Then '->> !!!!! MODIFICACION PARA PODER CALCULAR NOMINAS A TRABAJADORES QUE ESTEN DADOS DE BAJA
                'CALCULO DE CONCEPTOS A UTILIZAR EN EL CALCULO DEL ISPT SALARIOS
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' c_DOS_POR_CIENTO_SN_ runs last, after deductions and the electronic payroll
                ' routine.
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                ' In this mode only, a worker with CalcularNomina False is not skipped but passed
                ' to c_NO_CALCULADO_INCAPACITADO.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If


        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_PELTENO.ProcesarCalculoPTU : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Special-period mode: fee, bonus and gratification concepts come first, then totals, then an
    ''' income-tax routine chosen by regulation and table, and finally deductions.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(mTRABAJADOR As CLS_TRABAJADORc, _
                                              mPERIODO As CLS_PERIODO, _
                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              mSALDOS As CLS_SALDOS_COLLECTION, _
                                              mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                              mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina = True Then    '->> !!!!! MODIFICACION PARA PODER CALCULAR NOMINAS A TRABAJADORES QUE ESTEN DADOS DE BAJA
                p_01B_HonorariosAsimilables(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Only the first character of Modo_Operacion is checked, so any mode string
                ' beginning with "C" enables the p_01A fee routine and, later, the IVA and fee-ISR
                ' deductions.
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "C" Then
                    p_01A_HonorariosPeriodoEspecial(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                End If
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Or does not short-circuit, so all four concepts are looked up even when the
                ' first one already has regulation 80.
                If mCONCEPTOS("01B").Reglamento = 80 Or mCONCEPTOS("16A").Reglamento = 80 Or mCONCEPTOS("29").Reglamento = 80 Or mCONCEPTOS("29B").Reglamento = 80 Then
                    ' Trim makes a value such as " 99 " count as "99". Only table "99" uses the
                    ' ISPTProyectaPeriodo setting; any other table goes to d_51_ISPT_SegunTabla.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        ' Values 1, 2 and 3 pick the plain, projected and
                        ' projected-with-monthly-subsidy variants. For example, 2 calls
                        ' d_51_ISPT_Proyecta. Any other value matches no Case, so no ISPT routine
                        ' runs.
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select
                    Else
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                ElseIf mCONCEPTOS("29").Reglamento = 86 Then
                    ' The regulation-86 routine is reached only when none of 01B, 16A, 29 or 29B
                    ' has regulation 80 and concept 29 has regulation 86. For any other
                    ' combination no income-tax routine runs.
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "C" Then
                    d_51J_IVA_CAUSADO_HONORARIOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    d_51F_IVA_RETENIDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    d_51G_ISR_HONORARIOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                End If
                ' d_55_PENSION_ALIMENTICIA_ runs again here, after d_65 and after the "C"-mode IVA
                ' and fee-ISR routines, and before c_DEDU totals the deductions.
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Contingency mode: apart from the CalcularNomina check, it makes no concept calls.
    ''' </summary>
    Public Sub ProcesarCalculoContingencia(mTRABAJADOR As CLS_TRABAJADORc, _
                                           mPERIODO As CLS_PERIODO, _
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          mSALDOS As CLS_SALDOS_COLLECTION, _
                                          mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                          mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try
            If mTRABAJADOR.CalcularNomina = True Then '->> !!!!! MODIFICACION PARA PODER CALCULAR NOMINAS A TRABAJADORES QUE ESTEN DADOS DE BAJA
            End If

        Catch ex As Exception
            ' Unlike the first three modes, the exception is only shown and not rethrown, so the
            ' caller carries on as if the call had succeeded.
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Second special mode: like contingency mode, it only checks CalcularNomina and calls no
    ''' concept routines.
    ''' </summary>
    Public Sub ProcesarCalculoEspecial2(mTRABAJADOR As CLS_TRABAJADORc, _
                                        mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        mSALDOS As CLS_SALDOS_COLLECTION, _
                                        mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                        mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            If mTRABAJADOR.CalcularNomina = True Then '->> !!!!! MODIFICACION PARA PODER CALCULAR NOMINAS A TRABAJADORES QUE ESTEN DADOS DE BAJA
            End If
        Catch ex As Exception
            ' The exception is shown and then swallowed; the caller is not told that it happened.
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub


End Class
