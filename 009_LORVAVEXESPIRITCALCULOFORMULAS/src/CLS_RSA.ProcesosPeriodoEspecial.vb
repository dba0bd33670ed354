' Implements the special-period, contingency and second special calculation entry points of
' I_FORMULARIO for CLS_RSA. Only the special-period path does work: for a worker flagged for
' payroll, it runs five c_ calculation steps in a fixed order over one concept collection. Each
' entry point reports errors in a message box, and only the special-period one passes them on to
' its caller.
Imports ESPIRIT
Imports ESPIRIT.DB
Imports ESPIRIT.CLS_ENUMERACIONES
Imports LORVAVEX.ESPIRIT.DB
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.CALCULO_ENTIDAD

Partial Public Class CLS_RSA
    Implements I_FORMULARIO

#Region "EspecialPeriodos"

    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            ' Workers whose CalcularNomina flag is False are skipped entirely, so none of the five
            ' steps runs for them.
            If mTRABAJADOR.CalcularNomina Then
                ' Each step receives the same worker, period and mCONCEPTOS objects, in this fixed
                ' sequence.
                Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch e As Exception
            ' The exception is rethrown after the message, so the caller sees the failure.
            ' Each failing worker opens its own modal box.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & e.Message)
            Throw
        End Try
    End Sub

#End Region

#Region "ESPECIAL2"

    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try
            ' The flag is tested, but no step runs under it, so the sub returns without doing any
            ' work either way.
            If mTRABAJADOR.CalcularNomina Then
            End If
        Catch e As Exception
            ' The error is only shown and not rethrown, so the caller carries on.
            MessageBox.Show("ProcesarCalculoContingencia : " & e.Message)
        End Try
    End Sub

    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            ' Has the same shape as the contingency entry: the flag test guards no steps.
            If mTRABAJADOR.CalcularNomina Then
            End If
        Catch e As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & e.Message)
        End Try
    End Sub

#End Region

End Class
