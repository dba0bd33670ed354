' Runs the payroll formula sequences for the savings-fund, PTU, special-period, contingency and
' second special run types, as entry points of I_FORMULARIO. Each entry point receives one worker,
' the period and that worker's concept collection, and calls its formula routines in a fixed
' order. The routines work on the same mCONCEPTOS collection, so later steps such as deduction and
' payment totals see what earlier steps left there. Work is done only when the worker's
' CalcularNomina flag is True. The first three entry points show an error in a message box and
' rethrow it; the last two only show it.
Imports System.Data.SqlClient
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports ConsoftCore
Imports ConsoftLogic

Partial Public Class CLS_CRYSTAL_DRANORO_027
    Implements I_FORMULARIO

#Region " 14.0 FONDO DE AHORRO "

    ''' <summary>
    ''' Savings-fund run: the worker and company refund steps come first, then the perception,
    ''' exempt and taxable steps, and the deduction and cheque steps last.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            ' When the flag is False nothing is computed and the concepts stay as they came in.
            If mTRABAJADOR.CalcularNomina = True Then
                ' Both refund routines receive the annual, balance and overtime collections, which
                ' the later total steps do not take.
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' c_CHEQ_NOMINA_ELECTRONICA_ follows c_DEDU_DEDUCCIONES_ in every run type here,
                ' so it runs after the deduction step.
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If
        Catch ex As Exception
            ' The error is shown and rethrown, so the caller does not keep a half-computed worker.
            MessageBox.Show("CLS_IXLEDOR.ProcesarCalculoFondoAhorro : " + ex.Message)
            Throw
        End Try
    End Sub

#End Region

#Region " 15.0 PTU "

    ''' <summary>
    ''' PTU run: the days step feeds the payment step, and the tax and support deductions run before
    ''' the deduction total.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            If mTRABAJADOR.CalcularNomina = True Then

                ' c_DPTU_DIAS_PTU_ runs before p_31_PTU_PAGO_, which comes next.
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' c_DOS_POR_CIENTO_SN_ is the last step, after the cheque step, both here and in
                ' the special-period run.
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                ' Unlike the other run types, PTU still calls a routine for a worker whose flag is
                ' False, through c_NO_CALCULADO_INCAPACITADO.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_IXLEDOR.ProcesarCalculoPTU : " + ex.Message)
            Throw
        End Try
    End Sub

#End Region

#Region " 19.0 PERIODO ESPECIAL "

    ''' <summary>
    ''' Special-period run: bonus 29 is computed first, and its Reglamento value then picks how tax
    ''' is withheld.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina = True Then
                p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                ' The tax path is chosen only for Reglamento 80 or 86; any other value skips tax
                ' and goes straight to pension and deductions.
                If mCONCEPTOS.item("29").Reglamento = 80 Then
                    ' Tabla_Ispt is trimmed first, so " 99 " also picks the projection path; for
                    ' example " 99 " with ISPTProyectaPeriodo 2 runs d_51_ISPT_Proyecta.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        ' The global parameter picks the variant; values other than 1, 2 or 3
                        ' match no Case, and no tax routine runs.
                        Select Case LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                ' This variant alone takes an extra flag, passed as "N".
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select

                    Else
                        ' Any other table code uses d_51_ISPT_SegunTabla, which takes no annual
                        ' collection.
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                ElseIf mCONCEPTOS.item("29").Reglamento = 86 Then
                    ' Reglamento 86 uses a separate routine in place of the table or projection
                    ' logic.
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' Pension runs after tax in both the special-period and PTU runs.
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Contingency run: when the flag is True the body runs no formula routine, and an error is
    ''' only displayed, not rethrown.
    ''' </summary>
    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                      ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try
            If mTRABAJADOR.CalcularNomina = True Then
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Second special run: its body has the same shape as the contingency run, with no formula
    ''' routine and a displayed error.
    ''' </summary>
    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                      ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            If mTRABAJADOR.CalcularNomina = True Then
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub

#End Region

End Class
