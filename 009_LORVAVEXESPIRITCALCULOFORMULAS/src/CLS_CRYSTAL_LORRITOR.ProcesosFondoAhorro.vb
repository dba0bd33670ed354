' Runs the special payroll calculations that the I_FORMULARIO interface exposes: fondo de ahorro
' refund, PTU, special period, and two further entry points. Each method receives the worker,
' period and concept collections. It does work only when mTRABAJADOR.CalcularNomina is true, then
' calls concept routines of this partial class in a fixed order. Earlier steps fill concepts that
' later steps total, tax or deduct from. The fondo de ahorro, PTU and special-period methods show
' a message box on failure and then rethrow to the caller.
Imports usNomina.BaseDatos.Nomina
Imports usNomina.BaseDatos
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.CONCEPTOS
Imports LORVAVEX.BaseDatos
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_LORRITOR
    Implements I_FORMULARIO

#Region "2.0.26.8 12/NOV/2015,    FONDO de AHORRO,  DEVOLUCION  "

    ''' <summary>
    ''' Refunds the worker's fondo de ahorro share, then the employer's share. It then recomputes
    ''' perceptions, exempt, taxed, deductions and the electronic-payroll total over the concepts
    ''' those refunds changed. If CalcularNomina is false, nothing is calculated.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            If mTRABAJADOR.CalcularNomina Then

                ' Both refund steps must run before any totals, because the totalling routines
                ' read the concepts these steps set.
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)  '2.0.26.8 12/NOV/2015,    FONDO de AHORRO,  DEVOLUCION
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) '2.0.26.12 26/NOV/2015,  FONDO de AHORRO,  DEVOLUCION APORT.PATRONAL
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The perceptions total runs a second time here, after the exempt and
                ' taxed-perception steps. Keep both calls in this order.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' The message names the method for the user, and the bare Throw rethrows with the
            ' original stack, so the caller still sees the failure.
            MessageBox.Show("CLS_IXLEDOR.ProcesarCalculoFondoAhorro : " + ex.Message)
            Throw
        End Try
    End Sub
#End Region '2.0.26.8 12/NOV/2015,    FONDO de AHORRO,  DEVOLUCION

#Region "2.0.18 20/OCT/2015 PTU, PERIODO ESPECIAL,CONTINGENCIALES,....  "
    ''' <summary>
    ''' Calculates the PTU run. It computes PTU days and then the payment. It totals perceptions and
    ''' exempt amounts before the tax step reads them, then applies tax and alimony, and only then
    ''' totals deductions.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try

            If mTRABAJADOR.CalcularNomina Then
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The tax step here is the reglamento-86 PTU routine rather than the ISPT
                ' selection used for special periods.
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Alimony runs after tax so that it can see the tax deduction. It runs before
                ' c_DEDU_DEDUCCIONES_ so that the total includes it.
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                ' Unlike the other methods, PTU takes an explicit path when CalcularNomina is
                ' false, marking the worker through c_NO_CALCULADO_INCAPACITADO.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_IXLEDOR.ProcesarCalculoPTU : " + ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Calculates a special period that pays concept 29. It totals perceptions, exempt and taxed
    ''' perceptions. The Reglamento value of concept 29 then chooses the tax routine before alimony,
    ''' deductions and final totals run.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try

            If mTRABAJADOR.CalcularNomina Then
                p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Reglamento 80 uses the ISPT routines and 86 uses d_51x_REGLAMENTO_86_. Any other
                ' value skips the tax step entirely.
                If mCONCEPTOS("29").Reglamento = 80 Then
                    ' Tabla_Ispt is trimmed, so " 99 " also matches. Any other table code goes to
                    ' d_51_ISPT_SegunTabla.
                    If mPERIODO.Tabla_Ispt.Trim() = "99" Then
                        ' With table 99, the global ISPTProyectaPeriodo setting picks the variant.
                        ' For example, 2 calls d_51_ISPT_Proyecta, while a value outside 1 to 3
                        ' matches no case and no tax is calculated.
                        Select Case LORVAVEX.ESPIRIT.gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                ' The monthly-subsidy projection variant is called with the flag
                                ' "N". It is the only variant that takes an extra argument.
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select
                    Else
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                ElseIf mCONCEPTOS("29").Reglamento = 86 Then
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                ' Alimony runs after whichever tax branch was taken and before the deductions
                ' total.
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " + ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The body does nothing when CalcularNomina is true, and a caught exception is only shown, not
    ''' rethrown, so the caller continues.
    ''' </summary>
    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try

            If mTRABAJADOR.CalcularNomina Then
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' This has the same shape as the contingency method: an empty calculation branch, and errors
    ''' are shown in a message box without being rethrown.
    ''' </summary>
    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try

            If mTRABAJADOR.CalcularNomina Then
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " + ex.Message)
        End Try
    End Sub


#End Region '2.0.18 20/OCT/2015 PTU, PERIODO ESPECIAL,CONTINGENCIALES,..
End Class
