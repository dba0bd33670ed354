' Runs the per-worker payroll calculation for three special run types: savings fund, profit
' sharing and special period. It also holds two entry points with empty bodies. Each is called
' through I_FORMULARIO with the same six arguments and does nothing unless the worker's
' CalcularNomina flag is True. Each routine calls a fixed sequence of steps that share the
' mCONCEPTOS collection, so a later step sees whatever earlier steps stored there, and reordering
' the calls can change the results. The first three routines show any exception in a message box
' and rethrow it; the last two only show it.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports ConsoftCore.v5._2._5._2
Imports ConsoftLogic.v5._2._5._2

Partial Public Class CLS_CRYSTAL_VTA_030
    Implements I_FORMULARIO
#Region "Calculo de fondo de ahorro"

    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        ' Any exception stops the remaining steps for this worker, is shown in a message box and
        ' is passed on to the caller.
        Try
            'esta linea la nom referencia una instancia de la classe trabajador y su propiedad 
            'CalcularNomina  entse como entendi es para variable compulsiva que es el caso del 
            'modificacaro de sueldtos 
            If mTRABAJADOR.CalcularNomina = True Then
                ' The c_ steps below run after both p_44 steps, so whatever the p_44 steps store
                ' in mCONCEPTOS is already in place when the c_ steps read it.
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' This is the second call to c_PERC_PERCEPCIONES_ in this sequence, made after
                ' c_EXEN_EXENTOS_NOMINA_ and c_PGR1_PERCEPCION_GRAVADA_ have run.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_VTA_030.ProcesarCalculoFondoAhorro : " & ex.Message)
            ' A bare Throw rethrows the same exception object with its original stack trace.
            Throw
        End Try
    End Sub
#End Region
#Region "calculo de ptu"

    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            If mTRABAJADOR.CalcularNomina = True Then

                ' c_DPTU_DIAS_PTU_ runs before p_31_PTU_PAGO_, so anything the payment step reads
                ' from mCONCEPTOS about days is already filled.
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' d_51x_REGLAMENTO_86_PTU_ comes after c_PERC_PERCEPCIONES_ and
                ' c_EXEN_EXENTOS_NOMINA_ but before c_DEDU_DEDUCCIONES_, so the deductions total
                ' runs after it.
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                ' Only this routine has an Else branch; the other routines do nothing for a worker
                ' whose CalcularNomina is False.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If


        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_VTA_030.ProcesarCalculoPTU : " & ex.Message)
            Throw
        End Try
    End Sub

#End Region
#Region "calculo de periodo especial"


    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina = True Then

                p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Concept "29" is looked up by key, and its Reglamento picks the tax step. For
                ' example, with Reglamento 80, Tabla_Ispt " 99 " trimmed to "99" and
                ' ISPTProyectaPeriodo 2, only d_51_ISPT_Proyecta runs. With any Reglamento other
                ' than 80 or 86, no d_51 step runs at all.
                If mCONCEPTOS("29").Reglamento = 80 Then
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        ' An ISPTProyectaPeriodo value other than 1, 2 or 3 matches no Case, so no
                        ' tax step runs for this worker.
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select
                    Else
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS) ' 03052005
                    End If
                ElseIf mCONCEPTOS("29").Reglamento = 86 Then
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                ' The steps from here on run whichever tax branch was taken, including when none
                ' was.
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' c_DOS_POR_CIENTO_SN_ runs last, after c_CHEQ_NOMINA_ELECTRONICA_, here and in
                ' ProcesarCalculoPTU, but not in ProcesarCalculoFondoAhorro.
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception

            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
            Throw
        End Try
    End Sub

#End Region

    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try
            If mTRABAJADOR.CalcularNomina = True Then

            End If
        Catch ex As Exception
            ' Unlike the three routines above, this handler has no Throw, so the caller returns
            ' normally after the message.
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub

    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            If mTRABAJADOR.CalcularNomina = True Then


            End If
        Catch ex As Exception
            ' As in ProcesarCalculoContingencia, the exception is shown but not rethrown.
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try


    End Sub

End Class
