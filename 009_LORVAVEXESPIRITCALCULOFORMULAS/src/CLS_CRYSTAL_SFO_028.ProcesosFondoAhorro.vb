' Runs the special payroll calculations for one worker and one period: the savings-fund refund,
' profit sharing, a special-period bonus, and two handlers with empty bodies. Each handler first
' checks the worker's CalcularNomina flag, then calls the concept routines in a fixed order,
' passing every one the same mCONCEPTOS collection. The c_ routines come after the p_ and d_
' routines, so they work on the collection as the earlier calls leave it. Errors go to a message
' box; three handlers rethrow them and the last two do not.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_SFO_028
    Implements I_FORMULARIO


    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro

        ' Any exception is shown to the user and then rethrown, so the caller does not keep a
        ' half-computed worker.
        Try
            ' A worker whose CalcularNomina flag is not set gets nothing from this handler; unlike
            ' the profit-sharing handler, there is no Else branch.
            If mTRABAJADOR.CalcularNomina = True Then

                ' The worker and company refunds are the only calls here that also receive
                ' mANUALES, mSALDOS and mHORAsEXTRAS. They run before p_44Z_LIQFAEMPTRAB_, which
                ' gets only the worker, period and concepts.
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' c_PERC_PERCEPCIONES_ runs a second time, after c_PGR1_PERCEPCION_GRAVADA_. This
                ' second call sees the collection as that call left it.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_SFO_028.ProcesarCalculoFondoAhorro : " & ex.Message)
            ' A bare Throw rethrows the same exception with its original stack trace, rather than
            ' a new one raised from this line.
            Throw
        End Try
    End Sub
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                          ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU

        Try
            If mTRABAJADOR.CalcularNomina = True Then

                ' c_DPTU_DIAS_PTU_ runs before p_31_PTU_PAGO_, so the payment routine works on the
                ' collection as the days step leaves it.
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' d_51x_REGLAMENTO_86_PTU_ runs after the perception and exempt routines and
                ' before the deduction routines.
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                ' Only this handler does something for a worker without the CalcularNomina flag.
                ' Every other handler simply skips that worker.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_SFO_028.ProcesarCalculoPTU : " & ex.Message)
            Throw
        End Try
    End Sub
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial


        Try
            If mTRABAJADOR.CalcularNomina = True Then

                p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'Gravadas
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The Reglamento of concept "29" chooses the tax routine, and Tabla_Ispt refines
                ' the choice when it is 80. For example, Reglamento 80, Tabla_Ispt " 99 " (trimmed
                ' to "99") and ISPTProyectaPeriodo 2 lead to d_51_ISPT_Proyecta. Reglamento 80
                ' with any other table leads to d_51_ISPT_SegunTabla, and 86 leads to
                ' d_51x_REGLAMENTO_86_.
                If mCONCEPTOS("29").Reglamento = 80 Then
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        ' ISPTProyectaPeriodo is read from the global gPARAMS02. A value other
                        ' than 1, 2 or 3 matches no Case, so no tax routine runs.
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
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End If

                ' The deduction and closing routines run the same way whichever tax branch was
                ' taken above.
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
    ''' The flag check guards an empty body, so this handler computes nothing. Its Catch shows the
    ''' error without rethrowing, so the caller goes on normally.
    ''' </summary>
    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia

        Try
            If mTRABAJADOR.CalcularNomina = True Then

            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Same shape as the contingency handler: an empty guarded body and a Catch that only shows the
    ''' message.
    ''' </summary>
    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2

        Try
            If mTRABAJADOR.CalcularNomina = True Then

            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub
End Class
