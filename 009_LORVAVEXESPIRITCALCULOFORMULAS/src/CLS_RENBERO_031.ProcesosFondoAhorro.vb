' Implements the I_FORMULARIO entry points for special payroll runs of this class: savings-fund
' return, PTU, a special bonus period, contingency and a second special run. Each entry point
' checks mTRABAJADOR.CalcularNomina, then calls the concept routines in a fixed order, each
' reading and writing the shared mCONCEPTOS collection. The summary routines (c_PERC_, c_EXEN_,
' c_DEDU_, c_CHEQ_ and others) run after the concepts they total. Every entry point shows any
' exception in a message box and then rethrows it, so the caller still sees the failure.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.CALCULO.FUNCIONES

Imports MinetraLogic
Imports Minetra.TiempoHelper


Partial Public Class CLS_RENBERO_031
    Implements I_FORMULARIO

#Region "PERIODOS"

#Region "FONDO DE AHORRO"
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        ' Any exception is shown in a message box and rethrown. Steps already run for this
        ' worker keep their results in mCONCEPTOS.
        Try


            ' Workers with CalcularNomina False are skipped entirely, and mCONCEPTOS is left as
            ' received.
            If mTRABAJADOR.CalcularNomina = True Then

                ' Only these two steps receive mANUALES, mSALDOS and mHORAsEXTRAS. Both run before
                ' p_44Z_LIQFAEMPTRAB_, which gets only the worker, period and concepts.
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            End If


        Catch ex As Exception
            MessageBox.Show("CLS_RENBERO_031.ProcesarCalculoFondoAhorro : " + ex.Message)
            Throw
        End Try
    End Sub

#End Region


#Region "PTU"

    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try


            ' PTU is the only entry point with an Else branch. A worker with CalcularNomina False
            ' is passed to c_NO_CALCULADO_INCAPACITADO instead of being skipped.
            If mTRABAJADOR.CalcularNomina = True Then

                ' c_DPTU_DIAS_PTU_ runs before p_31_PTU_PAGO_, which follows it in the same
                ' mCONCEPTOS.
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The PTU run uses d_51x_REGLAMENTO_86_PTU_ here, with no choice on the concept's
                ' Reglamento as in the special period.
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Runs last, after deductions and the electronic payroll step.
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else

                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception
            MessageBox.Show("CLS_RENBERO_031.ProcesarCalculoPTU : " + ex.Message)
            Throw
        End Try


    End Sub

#End Region


#Region "PERIODO ESPECIAL"

    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try

            If mTRABAJADOR.CalcularNomina = True Then


                p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The tax routine depends on Reglamento of concept "29". A value of 80 uses the
                ' ISPT path and 86 uses d_51x_REGLAMENTO_86_. With any other value, no tax routine
                ' is called.
                If mCONCEPTOS.Item("29").Reglamento = 80 Then 'Bono
                    ' Tabla_Ispt is trimmed before comparison, so " 99 " also selects the
                    ' parameter-driven branch.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        ' ISPTProyectaPeriodo selects the routine. Example: Reglamento 80,
                        ' Tabla_Ispt "99" and parameter 2 call d_51_ISPT_Proyecta. A parameter
                        ' outside 1 to 3 calls no tax routine.
                        Select Case MOD_GLOBAL.gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                ' Only this variant takes an extra argument, passed as "N".
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select
                    Else

                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                ElseIf mCONCEPTOS.Item("29").Reglamento = 86 Then 'Bono
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End If

                ' The pension step runs after the tax step and before c_DEDU_DEDUCCIONES_, so the
                ' deduction total includes both.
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


#End Region

#End Region

#Region "CONTINGENCIAS"

    ''' <summary>
    ''' No calculation step is called for either value of CalcularNomina, so mCONCEPTOS is left as
    ''' received.
    ''' </summary>
    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try

            If mTRABAJADOR.CalcularNomina = True Then

            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " + ex.Message)
            Throw
        End Try


    End Sub

#End Region

#Region "ESPECIAL2"

    ''' <summary>
    ''' Like the contingency entry point, this calls no calculation step and leaves mCONCEPTOS
    ''' unchanged.
    ''' </summary>
    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try

            If mTRABAJADOR.CalcularNomina = True Then


            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " + ex.Message)
            Throw
        End Try

    End Sub
#End Region

End Class
