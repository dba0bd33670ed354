' Runs the special payroll computations (savings fund, PTU, special period, contingency and
' special form 2) for one worker as entry points of I_FORMULARIO. Each entry point checks the
' worker's CalcularNomina flag and then calls a fixed sequence of concept routines that read from
' and write to the shared mCONCEPTOS collection. The concept steps run first, then the routines
' that total perceptions, exempt amounts, taxable income and deductions, then the net or
' electronic payroll step. Errors are shown in a message box; the savings fund, PTU and special
' period paths rethrow them, while the contingency and special form 2 paths do not.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.ENTIDADES.SERCOM
Imports MinetraLogic

Partial Public Class CLS_OBMEVAN
    Implements I_FORMULARIO
#Region " FONDO AHORRO"
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            ' Only flagged workers are processed; unlike the PTU path, there is no else branch, so
            ' an unflagged worker is left untouched.
            If mTRABAJADOR.CalcularNomina Then
                ' The employee refund runs before the employer refund, and p_44Z_LIQFAEMPTRAB_
                ' runs after both, receiving only the concept collection, so it works from what
                ' those two steps left there.
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The totals come after every concept step because they are built from the amounts
                ' already written into mCONCEPTOS.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch exx As Exception
            ' The error is shown and rethrown, so the caller learns the worker is incomplete.
            ' Steps that ran before the failure stay applied, and the remaining steps are skipped.
            MessageBox.Show("CLS_OBMEVAN.ProcesarCalculoFondoAhorro : " & exx.Message)
            Throw
        End Try
    End Sub
#End Region
#Region " PTU"
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            ' PTU days are computed before p_31_PTU_PAGO_, and both run before the totals that
            ' read their results.
            If mTRABAJADOR.CalcularNomina Then
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' This deduction runs after the perceptions and exempt totals but before the
                ' deductions total, so its amount is counted in that total.
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' This runs after the net payroll step, as the last action on a flagged worker.
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                ' Workers not flagged for calculation still get this call, so PTU marks them
                ' instead of skipping them.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch exx As Exception
            MessageBox.Show("CLS_OBMEVAN.ProcesarCalculoPTU : " & exx.Message)
            Throw
        End Try
    End Sub
#End Region

#Region " PERIODO ESPECIAL"

    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina Then

                ' This receives the literal "N" as its last argument, along with the balances,
                ' overtime and annual collections that the later overtime steps also use.
                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                ' The previous-week double and triple overtime and the rest-day step come after
                ' the base perceptions and before any totals.
                p_10B_HorasDobles_SemanaAnterior(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_11B_HorasTriples_SemanaAnterior(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_18A_DESCANSOTRABAJADOANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The tax step runs only when concept "29" has Reglamento equal to 80. Otherwise
                ' no tax is added by this path before the deductions are totaled.
                If mCONCEPTOS("29").Reglamento = 80 Then
                    d_51_ISPTsinSUBS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End If
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch exx As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & exx.Message)
            Throw
        End Try
    End Sub


#End Region


#Region " CALCULO CONTINGENCIA"
    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                            ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia

        Try
            ' Both branches are empty, so for either flag value the concept collection is left
            ' exactly as it was received.
            If mTRABAJADOR.CalcularNomina Then

            Else
            End If
        Catch exx As Exception
            ' Unlike the savings fund, PTU and special period paths, this does not rethrow, so the
            ' caller continues as if the worker succeeded.
            MessageBox.Show("ProcesarCalculoContingencia : " & exx.Message)
        End Try
    End Sub

#End Region
#Region " CALCULO PARA FORMULARIO ESPECIAL 2 "
    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                            ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2

        Try
            ' As in the contingency path, neither branch calls any routine, so mCONCEPTOS is not
            ' changed.
            If mTRABAJADOR.CalcularNomina Then

            Else ' NO SE CALCULA LA NOMINA DEL TRABAJADOR

            End If

        Catch exx As Exception
            ' The exception is only shown, not rethrown, so the caller gets no failure signal from
            ' this method.
            MessageBox.Show("ProcesarCalculoEspecial2 : " & exx.Message)

        End Try
    End Sub
#End Region
End Class
