' Runs the non-ordinary payroll calculations for one employee: savings fund refund, PTU, special
' periods, contingency and a second special run. Each entry point receives the employee, the
' period, the concept collection, balances, overtime and annual concepts. Each step writes its
' result into the shared mCONCEPTOS collection in a fixed order, so totals, deductions and the net
' amount are computed after the earnings they read. Work is skipped when the employee's
' CalcularNomina flag is not True.
Imports ESPIRIT.CALCULO

'*************************************************************************************************
Partial Public Class CLS_CRYSTAL_DRANORO
    Implements I_FORMULARIO

#Region "FONDO AHORRO TRABAJADORES"
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        ' Any exception is shown in a message box and then passed on to the caller, so the steps
        ' after the failing one are skipped for this employee.
        Try
            ' Employees not flagged for calculation get no refund concepts at all; unlike the PTU
            ' run, no fallback routine is called for them.
            If mTRABAJADOR.CalcularNomina = True Then
                ' The employee's refund comes before the company's, and both come before the
                ' totals, because the perception, exempt and taxable totals below read the refund
                ' concepts from mCONCEPTOS.
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, _
                                                    mSALDOS, mHORAsEXTRAS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, _
                                                   mSALDOS, mHORAsEXTRAS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The perceptions total runs a second time, after the exempt and taxable steps,
                ' before deductions and the electronic payroll amount are computed.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_IXLEDOR.ProcesarCalculoFondoAhorro : " & ex.Message)
            Throw
        End Try
    End Sub
#End Region

#Region "PTU"

    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                 ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            ' Only the PTU run has an Else branch: employees not flagged for calculation still go
            ' through c_NO_CALCULADO_INCAPACITADO instead of being skipped.
            If mTRABAJADOR.CalcularNomina = True Then
                ' PTU days are computed first so the PTU payment can use them; the totals, the
                ' regulation 86 tax, alimony and deductions follow in that order, each reading
                ' concepts already stored.
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '' CALCULO DE 2 % SN
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' As in the savings fund run, the error is shown and rethrown, so the caller learns
            ' that this employee's PTU failed.
            MessageBox.Show("CLS_IXLEDOR.ProcesarCalculoPTU : " & ex.Message)
            Throw
        End Try
    End Sub
#End Region

#Region "calculo NOMINA ESPECIALES"
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina = True Then

                ' The bonus (concept 29) is calculated before the totals, and its Reglamento value
                ' then chooses the tax method below.
                p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'CALCULAMOS ESTANDO DENTRO LA TABLA 99
                If mCONCEPTOS("29").Reglamento = 80 Then
                    ' Reglamento 80 with ISR table "99" (compared after trimming spaces) uses the
                    ' global projection setting; any other table goes to d_51_ISPT_SegunTabla.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then

                        'verificamos si lo calculamos proyectado o sin proyectar (PERIODO)
                        Select Case ESPIRIT.MOD_GLOBAL.gPARAMS02.ISPTProyectaPeriodo
                            ' Only settings 1, 2 and 3 are handled; any other value of
                            ' ISPTProyectaPeriodo computes no tax on this path, and deductions are
                            ' then totalled without it.
                            Case 1  'sin proyectar
                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2  'proyectado
                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3  'proyectado SIN SUBSIDIO
                                ' The "N" argument is passed only in the projected-without-subsidy
                                ' case.
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select
                    Else
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                ElseIf mCONCEPTOS("29").Reglamento = 86 Then
                    ' When Reglamento is neither 80 nor 86, no tax step runs and the run goes on
                    ' to alimony and deductions.
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' Alimony is calculated after tax, and before the deductions total picks it up.
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' 2% SN
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
            Throw
        End Try
    End Sub
#End Region

#Region "CONTIGENCIAS"
    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try
            ' The flag is checked but no concepts are calculated, so this run leaves mCONCEPTOS
            ' unchanged.
            If mTRABAJADOR.CalcularNomina = True Then

            End If
        Catch ex As Exception
            ' Unlike the runs above, the error is not rethrown; after the message the caller
            ' continues as if the call had succeeded.
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub

    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            ' Same empty body as the contingency run: the flag check is the only work done.
            If mTRABAJADOR.CalcularNomina = True Then

            End If
        Catch ex As Exception
            ' Errors are swallowed here too once the message has been shown.
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub

#End Region


End Class
'*************************************************************************************************
