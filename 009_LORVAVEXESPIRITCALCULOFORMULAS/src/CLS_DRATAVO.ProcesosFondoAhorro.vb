' Runs the special payroll runs of the formula interface (savings-fund refund, profit sharing,
' special period and two more) for one worker, writing each result into the shared concept
' collection. Each entry point first checks the worker's CalcularNomina flag, then calls concept
' routines in a fixed order: earnings and their exempt and taxable splits come first, then tax,
' then deductions, then the net/electronic payroll concept. Later routines read totals that
' earlier ones wrote, so reordering the calls changes the results. Errors are shown in a message
' box; the first three entry points then rethrow.
Option Explicit On
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_DRATAVO
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO


''' <summary>
''' Refunds the savings fund: the worker's share first, then the company's, then recomputes totals
''' and net pay.
''' </summary>
Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try

            With mTRABAJADOR

                ' When the flag is False nothing is written and the method returns normally; only
                ' the PTU run has an else branch.
                If .CalcularNomina = True Then
                    p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' Earnings total runs before the exempt and taxable routines because they come
                    ' after it and build on it.
                    Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Earnings are totalled again after EXEN and PGR1, so the total reflects
                    ' whatever those two routines wrote.
                    Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Deductions are totalled before CHEQ, so the net concept is computed from
                    ' final earnings and deductions.
                    Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End If
            End With

        Catch ex As Exception
            ' The error is shown and then rethrown, so the caller does not get a normal return.
            ' Concepts written before the failure stay as they are.
            MessageBox.Show("CLS_CRYSTAL_CIS.ProcesarCalculoFondoAhorro : " + ex.Message)
            Throw
        End Try

    End Sub

Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO.ProcesarCalculoPTU
        Try

            With mTRABAJADOR

                If .CalcularNomina = True Then
                    ' The PTU day count is computed before p_31, so the days concept is in place
                    ' when the payment routine runs.
                    c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Tax on PTU follows the earnings and exempt totals it depends on.
                    d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Alimony is computed after tax and before the deductions total, so the
                    ' deductions total includes it.
                    d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The two-percent routine runs last, after the net concept has been produced.
                    c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Else
                    ' Unlike the other entry points, a worker not flagged for calculation is
                    ' marked through this routine instead of being skipped silently.
                    c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                End If
            End With

        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_CIS.ProcesarCalculoPTU : " + ex.Message)
            Throw
        End Try

    End Sub
Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try

            With mTRABAJADOR

                If .CalcularNomina = True Then

                    ' Concept 29 is the bonus, and its Reglamento value later selects the tax
                    ' method.
                    p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Reglamento 80 uses ISPT and 86 uses the regulation-86 routine; any other
                    ' value runs no tax routine at all. Concept 29 must exist in the collection.
                    If mCONCEPTOS.Item("29").Reglamento = 80 Then

                        ' Trim lets a padded code such as " 99 " still select the projection
                        ' branch; any other table code uses the table-based routine.
                        If mPERIODO.Tabla_Ispt.Trim = "99" Then
                            ' The global parameter picks the projection: for example 2 calls
                            ' d_51_ISPT_Proyecta. A value outside 1 to 3 matches no case, so no
                            ' tax is computed.
                            Select Case LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.ISPTProyectaPeriodo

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
                    ElseIf mCONCEPTOS.Item("29").Reglamento = 86 Then
                        d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    End If

                    ' These steps follow the tax branch in the same order as in the PTU run.
                    d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " + ex.Message)
            Throw
        End Try

    End Sub

Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                     ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO.ProcesarCalculoContingencia

Try

With mTRABAJADOR

	If .CalcularNomina = True Then


	End If
End With

Catch ex As Exception
' No Throw follows here, so the caller gets a normal return after the message.
MessageBox.Show("ProcesarCalculoContingencia : " + ex.Message)
End Try

End Sub

Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                             ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO.ProcesarCalculoEspecial2
Try

With mTRABAJADOR

	If .CalcularNomina = True Then


	End If
End With

Catch ex As Exception
' As in the contingency run, the error is shown but not rethrown.
MessageBox.Show("ProcesarCalculoEspecial2 : " + ex.Message)
End Try

End Sub

End Class
