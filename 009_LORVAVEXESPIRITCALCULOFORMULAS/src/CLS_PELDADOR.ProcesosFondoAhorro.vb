' Runs the per-worker payroll calculation sequences, with one public method for each calculation
' type that FORMULAS.I_FORMULARIO requires. Each method first reads mTRABAJADOR.CalcularNomina
' and, when it is true, calls its own fixed list of concept steps, in order, on the shared
' mCONCEPTOS collection. When the flag is false, the fondo ahorro and PTU runs call
' c_NO_CALCULADO_INCAPACITADO and the other methods do nothing. Any exception is shown in a
' message box, and only ProcesarCalculoFondoAhorro rethrows it.
Option Explicit On
Imports System.Windows.Forms
Imports MINETRA.NOMINAS_BO.Bases.VISUAL
Imports MINETRA.NOMINAS_BO.Bases
Imports LORVAVEX.ESPIRIT.CALCULO.BasesV7

Partial Public Class CLS_PELDADOR
    Implements FORMULAS.I_FORMULARIO

#Region "Procesos de Calculo"
    ''' <summary>
    ''' mSALDOS, mHORAsEXTRAS and mANUALES reach only the two liquidation steps, and mSALDOS also
    ''' reaches d_60_PRESTAMO_FA_. Every other step works from the worker, the period and the
    ''' concepts alone.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                             ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements FORMULAS.I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            ' The flag gates the whole sequence. When it is false, only the Else step runs.
            If mTRABAJADOR.CalcularNomina Then
                p_42A_INT_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                d_60_PRESTAMO_FA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                ' Here c_EXEN_EXENTOS_NOMINA_ runs after the liquidation and loan steps but before
                ' the anticipo deductions and c_PERC_PERCEPCIONES_. The other sequences place it
                ' at other points, so moving a step changes which earlier steps have already run
                ' against mCONCEPTOS.
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_58_DESC_ANTICIPO_FA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_58A_DESC_ANTICIPO_FA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' c_PERC_PERCEPCIONES_ and c_DEDU_DEDUCCIONES_ follow every concept step of this
                ' run, and c_CHEQ_NOMINA_ELECTRONICA2_ comes last.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else

                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception

            ' The exception is shown and then rethrown, so the caller can tell that this
            ' employee's run failed. The message box blocks until the
            ' user closes it.
            MessageBox.Show("CLS_GARDAZO.ProcesarCalculoFondoAhorro : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Of the three extra collections, only mANUALES is used, and only by p_31_PTU_PAGO_. mSALDOS
    ''' and mHORAsEXTRAS are passed to no step.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                             ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements FORMULAS.I_FORMULARIO.ProcesarCalculoPTU
        Try
            If mTRABAJADOR.CalcularNomina Then
                ' c_DPTU_DIAS_PTU_ runs first, ahead of p_31_PTU_PAGO_ and
                ' p_31A_COMPENSACION_PTU_.
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_31A_COMPENSACION_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' In this run, d_51B_REGLAMENTO_86_ and d_56_PENSION_ALIMENTICIA_ sit between
                ' c_PERC_PERCEPCIONES_ and c_DEDU_DEDUCCIONES_.
                d_51B_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_56_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Among the sequences here, only this one calls c_DOS_POR_CIENTO_SN_, and it runs
                ' after c_CHEQ_NOMINA_ELECTRONICA2_.
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else

                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception

            ' Unlike the fondo ahorro run, the exception is not rethrown. Once the box is closed,
            ' the method returns normally and the caller cannot tell the run failed.
            MessageBox.Show("ProcesarCalculoPTU : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Only the worker, the period and the concepts are passed to the steps of this run.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                             ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements FORMULAS.I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            ' There is no Else branch, so when CalcularNomina is false nothing runs, not even
            ' c_NO_CALCULADO_INCAPACITADO.
            If mTRABAJADOR.CalcularNomina Then
                p_03A_CompensacionExtra(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' In this sequence c_PERC_PERCEPCIONES_ runs before c_EXEN_EXENTOS_NOMINA_, the
                ' reverse of the fondo ahorro and PTU orders.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51B_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception

            ' The exception is swallowed after the message, as in the PTU run.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub

    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                             ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements FORMULAS.I_FORMULARIO.ProcesarCalculoContingencia
        Try
            If mTRABAJADOR.CalcularNomina Then

            End If
        Catch ex As Exception

            ' The exception is shown and then swallowed, and the method returns normally.
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub

    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                             ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements FORMULAS.I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            If mTRABAJADOR.CalcularNomina Then


            End If
        Catch ex As Exception

            ' As in the other non-fondo-ahorro runs, the error is only displayed and is not passed
            ' on to the caller.
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub

#End Region
End Class
