' Runs the per-worker calculations for the special payroll runs of I_FORMULARIO: the savings-fund
' refund, profit sharing (PTU), a special period, and two runs that calculate nothing. Each run
' acts only when the worker's CalcularNomina is True, then calls concept formulas in a fixed
' order: specific earnings first, then the generic totals of perceptions and exemptions, any tax
' or discount, the deductions total and the electronic-payroll check value. The formulas share
' their results through mCONCEPTOS, so a later total reads what an earlier step wrote there. Three
' runs show an error and rethrow it, while the contingency run and the second special run only
' show it.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT.MOD_CALCULO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.MOD_VARIABLES
Imports LORVAVEX.ESPIRIT.MOD_TOOLS
Imports LORVAVEX.SINTONIA
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL.gCFGPAGO
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_CUN2_029
    Implements I_FORMULARIO

    ''' <summary>
    ''' Builds a savings-fund refund run, where both refund formulas receive all six inputs because
    ''' they may read annual concepts, balances and overtime.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
                                     Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            ' There is no Else branch, so a worker flagged not to calculate gets no concepts at
            ' all in this run.
            If mTRABAJADOR.CalcularNomina = True Then
                ' The worker and company refunds are computed before any total, so the perception,
                ' exempt and taxable totals that follow include them.
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                'fondo de ahorro --FIN--
                'Todas las formulas genericas....
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Deductions are totalled after perceptions, and the check value comes next, so it
                ' sees both totals.
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' The error is shown and rethrown, so the remaining steps for this worker are
            ' skipped and the failure reaches the caller.
            MessageBox.Show("CLS_CRYSTAL_CUN2_029.ProcesarCalculoFondoAhorro : " & ex.Message)
            Throw
        End Try
    End Sub

    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            ' A worker flagged not to calculate still reaches a formula here, through the Else
            ' branch further down.
            If mTRABAJADOR.CalcularNomina = True Then

                ' Datos de la PTU
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' PTU days are computed just before the PTU payment, which runs next and may
                ' depend on them.
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Descuento del reglamento ptu
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Child support runs after the PTU regulation discount and before the deductions
                ' total, so that total includes both.
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' This formula runs last, after the check value has been set.
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                ' Unlike the savings-fund run, this run calls c_NO_CALCULADO_INCAPACITADO for
                ' workers who are not calculated.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_CUN2_029.ProcesarCalculoPTU : " & ex.Message)
            Throw
        End Try
    End Sub
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina = True Then

                ' Fee and bonus earnings come first, so the perception, exempt and taxable totals
                ' below include them.
                p_01B_HonorariosAsimilables(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Calculo Isr Reglamento 80
                If mCONCEPTOS.Item("29").Reglamento = 80 Then

                    ' Under rule 80 with table "99", ISPTProyectaPeriodo picks the ISR formula: 1
                    ' is the plain one, 2 the projecting one, and 3 the projecting one with
                    ' argument "N". Any other value matches no Case, so no ISR formula runs.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then

                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select

                    Else
                        ' With rule 80, a table other than "99" after trimming computes ISR from
                        ' that table.
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                ElseIf mCONCEPTOS.Item("29").Reglamento = 86 Then
                    ' The rule is read from concept "29", which is the bonus concept set above. If
                    ' that rule is neither 80 nor 86, no ISR or rule-based discount is applied.
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' Child support follows the tax step, so it runs after the tax is known and before
                ' the deductions total.
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If ' Si calcula nomina

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
            Throw
        End Try
    End Sub

    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try
            ' This run has no formulas, so a worker who is calculated gets no concepts from it.
            If mTRABAJADOR.CalcularNomina = True Then
            End If ' Si calcula nomina

        Catch ex As Exception
            ' The error is shown but not rethrown, so the caller goes on as if the run had
            ' succeeded.
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub

    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            ' Like the contingency run, this run calculates nothing for any worker.
            If mTRABAJADOR.CalcularNomina = True Then
            End If ' Si calcula nomina

        Catch ex As Exception
            ' The error is only shown, and the caller does not see the failure.
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub

End Class
