' Runs the payroll calculation steps of CLS_ROYAL for one worker through the I_FORMULARIO entry
' points, each taking the worker, period and concept collection plus balance, overtime and annual
' collections. Each entry point first checks mTRABAJADOR.CalcularNomina and then calls its own
' fixed sequence of step methods defined elsewhere in the class. Every step receives the same
' worker, period and concept collection, so they share state through mCONCEPTOS in the order they
' are called. Any exception shows a message box and is rethrown to the caller.
Imports System.Windows.Forms
Imports ESPIRIT.CALCULO.ESPIRIT
Imports NOMINA_NEGOCIO.CLS_TRABAJADOR
Imports LORVAVEX.Datos.CN_Datos
Imports NOMINA_NEGOCIO
Imports LORVAVEX

Partial Public Class CLS_ROYAL
    Implements I_FORMULARIO
    ''' <summary>
    ''' Only the worker, period and concept collection reach the steps; the other three arguments
    ''' are taken to satisfy the interface signature.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            ' When the flag is false, none of the steps below run, and only
            ' c_NO_CALCULADO_INCAPACITADO is called instead.
            If mTRABAJADOR.CalcularNomina Then

                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_04A_BINIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)  '04A
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '31
                p_31C_COMPENSACION_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '31C

                ' Here PGR1 runs before PERC and EXEN, whereas ProcesarCalculoPeriodoEspecial
                ' calls PERC and EXEN first and PGR1 after them.
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'PGR
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'PERC
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '55

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception
            ' A failing step skips all later steps for this worker, shows the message and
            ' passes the error on.
            MessageBox.Show("CLS_HYATTcc.ProcesarCalculoPTU : " + ex.Message)
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Runs a different set of steps from ProcesarCalculoPTU, adding 48 and 61 and leaving out
    ''' DPTU, 31, 31C, 55 and DOS_POR_CIENTO_SN.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial

        Try
            ' There is no Else branch, so a worker whose flag is false gets no step at all, not
            ' even c_NO_CALCULADO_INCAPACITADO.
            If mTRABAJADOR.CalcularNomina Then

                p_04A_BINIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_48_VIATICOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'PERC
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'PGR
                d_61_PAGO_X_CHEQUE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " + ex.Message)
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' The guarded block holds no steps, so a call leaves the concepts unchanged whatever the
    ''' worker's flag is.
    ''' </summary>
    Public Sub ProcesarCalculoContingencia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try
            If mTRABAJADOR.CalcularNomina Then

            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " + ex.Message)
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Like ProcesarCalculoContingencia, no step runs here for any worker, so only reading
    ''' CalcularNomina can reach the Catch.
    ''' </summary>
    Public Sub ProcesarCalculoEspecial2(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            If mTRABAJADOR.CalcularNomina Then

            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " + ex.Message)
            Throw
        End Try

    End Sub

End Class
