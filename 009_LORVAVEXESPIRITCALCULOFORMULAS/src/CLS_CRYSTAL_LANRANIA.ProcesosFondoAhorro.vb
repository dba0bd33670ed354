' Runs the payroll calculation for one worker in the savings-fund return, profit-sharing (PTU),
' special-period, contingency and second special run types, through this class's I_FORMULARIO
' entry points. Each entry point checks the worker's CalcularNomina flag. It then calls concept
' steps in a fixed order, giving each step the same worker, period and concepts collection.
' Specific payments come first, then the earnings and exempt totals, then tax, alimony and
' deductions, and finally the electronic payroll step. Errors are shown in a message box; the
' first three entry points rethrow them, the last two do not.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CLS_PERIODO
Imports LORVAVEX.ESPIRIT.CLS_TRABAJADOR
Imports LORVAVEX.ESPIRIT.CLS_CONCEPTO
Imports LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS
Imports LORVAVEX.ESPIRIT.CLS_SALDO_COLLECTION
Imports LORVAVEX.ESPIRIT.CLS_SALDO
Imports LORVAVEX.ESPIRIT.CLS_FALTA_COLLECTION
Imports LORVAVEX.ESPIRIT.CLS_FALTA
Imports LORVAVEX.ESPIRIT.CLS_TIEMPO_EXTRA
Imports LORVAVEX.ESPIRIT.CLS_TIEMPo_EXTRA_COLLECTION

Partial Public Class CLS_CRYSTAL_LANRANIA
    Implements I_FORMULARIO

    '******21/11/2016******
    Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                   ByVal mPERIODO As CLS_PERIODO,
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                   ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro

        Try

            ' Workers whose CalcularNomina flag is False get no step at all in this run type, not
            ' even a not-calculated mark.
            If mTRABAJADOR.CalcularNomina = True Then

                'Devolucion de Fondo de Ahorro
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' The employee's share of the fund is returned before the company's share, and
                ' both run before any totals, so the totals below include them.
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' Earnings and exempt amounts are totalled right after the fund returns, before
                ' the taxable-earnings step.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The taxable-earnings step sits between the exempt total and the second earnings
                ' total.
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The earnings total runs a second time here, after the taxable-earnings step, so
                ' deductions and the payroll step below follow that repeated total.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The electronic payroll step is the last call, after deductions, in every run
                ' type that reaches it.
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If


        Catch ex As Exception
            ' The exception is shown and then rethrown, so the caller sees the failure;
            ' nothing written by earlier steps is undone.
            MessageBox.Show("CLS_CRYSTAL_LANRANIA.ProcesarCalculoFondoAhorro : " + ex.Message)
            Throw
        End Try
    End Sub
    '******05-03-2025******

    Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU

        Try

            ' Unlike the other entry points, this one has an Else branch: a worker with
            ' CalcularNomina False is marked as not calculated.
            If mTRABAJADOR.CalcularNomina = True Then

                '-> Días de PTU
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '-> PTU
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                '-> Compensación
                '***06-03-2024**s
                p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '***06-03-2024**e

                '-> Percepciones
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' No taxable-earnings step runs in this sequence; tax is taken straight after the
                ' exempt total, through the Reglamento 86 PTU routine.
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '-> ISPT
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '-> PENSIONES ALIMENTICIAS
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '-> Deducciones
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' After the electronic payroll step, the two-per-cent step runs as the last one in
                ' the PTU and special-period sequences.
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                '-> Se marca no calculado
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If


        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_LANRANIA.ProcesarCalculoPTU : " + ex.Message)
            ' Rethrowing stops the caller from treating this worker as processed; the message box
            ' appears first and blocks until it is closed.
            Throw
        End Try
    End Sub

    Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial

        Try

            ' The compensation and bonus steps run before the totals, so the totals include them.
            If mTRABAJADOR.CalcularNomina = True Then

                '-> Compensación
                p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                '-> Bono
                p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '-> Percepciones
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '-> ISPT
                If mCONCEPTOS("29").Reglamento = 80 Then

                    ' This branch runs only when concept 29 has Reglamento 80. The period's
                    ' Tabla_Ispt is trimmed first, so " 99 " matches. Example: Tabla_Ispt "99"
                    ' with ISPTProyectaPeriodo 2 calls d_51_ISPT_Proyecta. Any parameter value
                    ' other than 1, 2 or 3 calls no tax routine.
                    If mPERIODO.Tabla_Ispt.Trim() = "99" Then
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2 'Redondeo a 2 decimales CCT
                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3 'Redondeo a 2 decimales
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select
                    Else
                        '**** Proceso Segun Tabla ****
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                ElseIf mCONCEPTOS("29").Reglamento = 86 Then
                    ' Concept 29 has Reglamento 86 here, so the same Reglamento 86 routine runs as
                    ' for compensation.
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ElseIf mCONCEPTOS("08A").Reglamento = 86 Then
                    ' Concept 08A is checked only when concept 29's Reglamento is neither 80 nor
                    ' 86. If 08A is not 86 either, no tax step runs, and alimony and deductions
                    ' still follow.
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                '-> PENSIONES ALIMENTICIAS
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '-> Deducciones
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If


        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " + ex.Message)
            ' A failure in any step skips the remaining steps for this worker, because the rethrow
            ' leaves the method at once.
            Throw
        End Try

    End Sub

    Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia

        Try

            ' The guard holds no calculation steps, so this method leaves every concept as it was.
            If mTRABAJADOR.CalcularNomina = True Then

            End If

        Catch ex As Exception
            ' This message is shown without a rethrow, so the caller goes on as if the run
            ' succeeded.
            MessageBox.Show("ProcesarCalculoContingencia : " + ex.Message)
        End Try
    End Sub


    Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                 ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2

        Try

            ' Like the contingency run, nothing runs inside the guard, and any exception is only
            ' shown, not rethrown.
            If mTRABAJADOR.CalcularNomina = True Then

            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " + ex.Message)
        End Try

    End Sub

End Class
