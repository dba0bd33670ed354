' Implements the I_FORMULARIO entry points that a calculation run calls for one worker and period.
' Each entry point runs a fixed sequence of concept routines over the same mCONCEPTOS collection.
' A routine runs its steps only when the worker's CalcularNomina flag is True. The sequence puts
' the specific payments first (savings-fund refunds, profit sharing, bonus), then tax or other
' deductions, and the perception, deduction and net-pay totals last. Errors are shown in a message
' box, and three of the routines then rethrow them.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CONCEPTOS

Partial Public Class CLS_DRATAVO_518
    Implements I_FORMULARIO

#Region "Patrón"

    ''' <summary>
    ''' Savings-fund settlement: the worker's refund and then the company's refund are computed,
    ''' followed by the totals. Only the two refund routines receive the balances, overtime and
    ''' annual-concept arguments.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        ' Any exception stops the remaining steps, and concepts already computed stay as they are.
        ' The error is shown in a message box and then passed on to the caller.
        Try
            If mTRABAJADOR.CalcularNomina = True Then

                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The perceptions total runs a second time here, after the exempt and
                ' taxable-perception steps. The deductions and net-pay steps that follow therefore
                ' see the total as it stands after those two steps.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Unlike the special-period routine, no ISPT step runs between the perception
                ' totals and the deductions.
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("CLS_CRYSTAL_CIS.ProcesarCalculoFondoAhorro : " + ex.Message())
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Profit-sharing run: the PTU days come before the PTU payment. Then come the perception and
    ''' exemption totals, the regulation-86 PTU deduction and alimony, and finally deductions, net
    ''' pay and the two-percent step.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try

            If mTRABAJADOR.CalcularNomina = True Then

                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                ' Only this routine acts when CalcularNomina is False: it calls
                ' c_NO_CALCULADO_INCAPACITADO instead of doing nothing.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("CLS_CRYSTAL_CIS.ProcesarCalculoPTU : " + ex.Message())
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Special period: bonus concept 29 is computed first, then the perception, exemption and
    ''' taxable totals. The Reglamento field of concept 29 then picks how tax is withheld.
    ''' </summary>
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
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' A value of 80 goes through ISPT and 86 through d_51x_REGLAMENTO_86_. Any other
                ' value skips the tax step and continues straight to alimony and deductions.
                If mCONCEPTOS.Item("29").Reglamento = 80 Then

                    ' Tabla_Ispt is trimmed before the comparison, so " 99 " also selects the
                    ' global projection setting. Any other table value uses d_51_ISPT_SegunTabla.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then

                        ' The global setting chooses the ISPT routine: 1 is plain, 2 is projected,
                        ' and 3 is projected with the monthly subsidy, passing "N". Any other
                        ' value matches no Case, so no ISPT is computed for the period.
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

                ElseIf mCONCEPTOS.Item("29").Reglamento = 86 Then

                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End If

                ' These closing steps run whichever tax branch was taken above, including when no
                ' tax step ran.
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("ProcesarCalculoPeriodoEspecial : " + ex.Message())
            Throw
        End Try
    End Sub

    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia

        Try

            If mTRABAJADOR.CalcularNomina = True Then

            End If

        Catch ex As System.Exception
            ' Unlike the three routines above, this handler only shows the error and does not
            ' rethrow it. The caller therefore continues as if the call had succeeded.
            System.Windows.Forms.MessageBox.Show("ProcesarCalculoContingencia : " + ex.Message())
        End Try
    End Sub

    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2

        Try

            If mTRABAJADOR.CalcularNomina = True Then

            End If

        Catch ex As System.Exception
            ' As in ProcesarCalculoContingencia, the error is shown but not passed on to the
            ' caller.
            System.Windows.Forms.MessageBox.Show("ProcesarCalculoEspecial2 : " + ex.Message())
        End Try
    End Sub

#End Region

End Class
