' Runs ordered sequences of per-employee calculation steps for several kinds of payroll run, as
' this class's part of I_FORMULARIO. Each entry point acts only when mTRABAJADOR.CalcularNomina is
' true. Each one first runs the steps that set concept amounts in mCONCEPTOS, and then the c_
' total steps (perceptions, exempt, taxable, deductions, net), so the totals include the amounts
' just set. Tax and deduction steps come after the taxable total and before the deductions total.
' The methods share no state of their own: everything passes through the collections given as
' arguments.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_UTILERIA_FORMULAS
Imports LORVAVEX.ESPIRIT.PROCESOS

Imports ADM = LORVAVEX.ESPIRIT.ADMINISTRACION
Imports GEN = LORVAVEX.ESPIRIT.GENERALES.MOD_GLOBAL
Imports PER = LORVAVEX.ESPIRIT.PERIODOS
Imports REP = LORVAVEX.ESPIRIT.REPORTES.GLOBAL
Imports MOV = LORVAVEX.ESPIRIT.MOVIMIENTOS.GLOBAL
Imports OPR = LORVAVEX.ESPIRIT.OPERACIONES.GLOBALES

Partial Public Class CLS_CRYSTAL_CUN
    Implements I_FORMULARIO

#Region "FORMULAS ------------------------------------------------------------------------------------"


#Region "PASO 44.1  CALCULAR FONDO DE AHORRO *******************************************"
    ''' <summary>
    ''' Both p_44 steps run before the totals, so their amounts reach c_PERC_PERCEPCIONES_ and the
    ''' later totals.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
                                mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro

        ' An exception stops this employee's remaining steps and is shown in a message box,
        ' then rethrown, so the caller does not save the totals of the steps that ran.
        Try

            ' When CalcularNomina is false, nothing runs here and mCONCEPTOS is left as it was.
            ' The PTU path instead calls c_NO_CALCULADO_INCAPACITADO in that case.
            If mTRABAJADOR.CalcularNomina Then
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If
        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_CUN.ProcesarCalculoFondoAhorro : " & ex.Message)
            Throw
        End Try
    End Sub
#End Region

#Region "PASO 31. PTU. CALCULAR PTU PROPORCIONAL"
    ''' <summary>
    ''' The PTU steps come first: days, then payment, then p_08A_CompensacionCCT. Next come the
    ''' totals, the withholding, the pension deduction, the deductions total, the net and finally
    ''' c_DOS_POR_CIENTO_SN_.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
                        mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU

        Try
            If mTRABAJADOR.CalcularNomina Then

                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Runs after the perception and exempt totals and before c_DEDU_DEDUCCIONES_, so
                ' it falls inside the deductions total.
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                ' Only reached for employees whose CalcularNomina is false, so the run still marks
                ' them instead of skipping them silently.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_CUN.ProcesarCalculoPTU : " & ex.Message)
            Throw
        End Try
    End Sub
#End Region

#Region "Calculo Pago por periodo especial"
    ''' <summary>
    ''' Runs the p_01B and p_29 payments and the perception, exempt and taxable totals. Then one tax
    ''' step is chosen by the rule on concept "29". The pension deduction, deductions total, net and
    ''' c_DOS_POR_CIENTO_SN_ follow.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina Then

                Call p_01B_HonorariosAsimilables(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                Call p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The Reglamento of concept "29" selects the tax path: 80 uses the ISPT table
                ' routines and 86 uses d_51x_REGLAMENTO_86_. Any other value runs no tax step, and
                ' the method goes straight to the pension deduction.
                If mCONCEPTOS("29").Reglamento = 80 Then
                    ' Tabla_Ispt is trimmed before comparing, so a value of " 99 " also takes this
                    ' branch. For example, Reglamento 80 with Tabla_Ispt " 99 " and
                    ' ISPTProyectaPeriodo 2 calls d_51_ISPT_Proyecta.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        ' Only the values 1, 2 and 3 are handled. Any other value of
                        ' ISPTProyectaPeriodo computes no tax for this employee, and no error is
                        ' raised.
                        Select Case MOD_GLOBAL.gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                Call d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                            Case 2
                                Call d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                            Case 3
                                Call d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")

                        End Select
                    Else
                        ' Any table other than "99" goes to d_51_ISPT_SegunTabla, whatever the
                        ' value of ISPTProyectaPeriodo.
                        Call d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                ElseIf mCONCEPTOS("29").Reglamento = 86 Then
                    Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End If


                Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
            Throw
        End Try
    End Sub
#End Region

#Region "Calculo Pago por Fiscal Contigencia"
    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try
            If mTRABAJADOR.CalcularNomina Then

            End If
        Catch ex As Exception
            ' Unlike the three methods above, this one does not rethrow, so after the message the
            ' caller goes on as if the step succeeded.
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try

    End Sub
#End Region


#Region "Calculo Especial 2"
    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            If mTRABAJADOR.CalcularNomina Then

            End If
        Catch ex As Exception
            ' As in ProcesarCalculoContingencia, the exception is only shown and not rethrown.
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try

    End Sub
#End Region

#End Region

End Class
