' Runs the special payroll calculations that the I_FORMULARIO interface asks for: the savings-fund
' payout, PTU and the special period, plus two entry points whose bodies do nothing. Each active
' entry point checks the worker's CalcularNomina flag and then calls a fixed sequence of concept
' routines. Every routine receives the same mCONCEPTOS collection, so each one works on whatever
' the earlier calls in the sequence left there. Concept routines run first, then the totals
' routines such as perceptions, exemptions, deductions and the cheque. Errors are shown in a
' message box; the three active entry points also rethrow them.
Imports System.Data.SqlClient
Imports LORVAVEX.Data
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_IXLEDOR
    Implements I_FORMULARIO
#Region "Calculo Especial"
    ''' <summary>
    ''' Of all the calls in this file, only the two fund payout routines receive mSALDOS and
    ''' mHORAsEXTRAS.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mSALDOS As CLS_SALDOS_COLLECTION,
                                          mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                          mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            ' A worker with CalcularNomina False gets no calculation at all here, whereas the PTU
            ' entry point sends such a worker to c_NO_CALCULADO_INCAPACITADO.
            If mTRABAJADOR.CalcularNomina = False Then Exit Sub
            '  NO 1 mesa es a cargo peridodo 02

            p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Both payout parts, the worker's and the company's, are computed before any totals,
            ' so the totals routines below run after them.
            p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' NO 3,4,5
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' NO 6
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' NO 7 mesa es a cargo peridodo 02
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' NO 8 mesa es a cargo peridodo 02
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            ' Any error stops the remaining steps for this worker, is shown on screen and is
            ' then passed on, so the caller learns that the worker did not finish.
            MessageBox.Show("CLS_IXLEDOR.ProcesarCalculoFondoAhorro : " & ex.Message)
            Throw
        End Try
    End Sub
#End Region
#Region " Interface Calculo Periodo Especial "
    Public Sub ProcesarCalculoPTU(mTRABAJADOR As CLS_TRABAJADORc,
                                  mPERIODO As CLS_PERIODO,
                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  mSALDOS As CLS_SALDOS_COLLECTION,
                                  mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                  mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            If mTRABAJADOR.CalcularNomina Then
                ' The PTU days are computed first, followed by the PTU payment, and only then the
                ' totals.
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' PTU withholding always goes through d_51x_REGLAMENTO_86_PTU_, after exemptions
                ' are known; unlike the special period, it never branches on the ISPT table.
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                ' Workers who are not calculated still pass through this routine instead of being
                ' skipped silently.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_IXLEDOR.ProcesarCalculoPTU : " & ex.Message)
            Throw
        End Try
    End Sub
    Public Sub ProcesarCalculoPeriodoEspecial(mTRABAJADOR As CLS_TRABAJADORc,
                                              mPERIODO As CLS_PERIODO,
                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              mSALDOS As CLS_SALDOS_COLLECTION,
                                              mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                              mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina Then
                ' The bonus is concept "29", and its Reglamento value below decides how tax is
                ' withheld on it.
                p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Reglamento 80 uses the ISPT routines, and 86 uses d_51x_REGLAMENTO_86_. Any
                ' other value computes no withholding in this method, and the pension and totals
                ' steps still run.
                If mCONCEPTOS.Item("29").Reglamento = 80 Then
                    ' The trimmed table code "99" picks the routine from
                    ' gPARAMS02.ISPTProyectaPeriodo. For example, a value of 2 runs
                    ' d_51_ISPT_Proyecta. Values other than 1, 2 or 3 match no case, so no tax
                    ' routine runs.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3 ' Usar I1
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select
                    Else
                        ' Any table code other than "99" computes the tax from the period's own
                        ' table.
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                ElseIf mCONCEPTOS.Item("29").Reglamento = 86 Then
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                ' Pension is taken after the withholding, so it runs once the tax routines have
                ' been applied to the collection.
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
            ' The rethrow lets the caller stop or record this worker after the message is shown.
            Throw
        End Try
    End Sub
#End Region
#Region "Obsoletas"
    Public Sub ProcesarCalculoContingencia(mTRABAJADOR As CLS_TRABAJADORc,
                                           mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           mSALDOS As CLS_SALDOS_COLLECTION,
                                           mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                           mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
        ' The body is empty, so nothing is calculated for any worker.
        Try
            If mTRABAJADOR.CalcularNomina Then
            End If
        Catch ex As Exception
            ' There is no Throw here, so the caller continues as if the call had succeeded.
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub
    Public Sub ProcesarCalculoEspecial2(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        mSALDOS As CLS_SALDOS_COLLECTION,
                                        mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            ' The body is empty, as in ProcesarCalculoContingencia.
            If mTRABAJADOR.CalcularNomina Then

            End If
        Catch ex As Exception
            ' Errors are only displayed and are not rethrown.
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub

#End Region
End Class
