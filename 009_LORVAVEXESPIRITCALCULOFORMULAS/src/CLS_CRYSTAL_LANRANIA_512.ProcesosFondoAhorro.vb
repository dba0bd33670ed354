' Computes each worker's concept amounts for the special payroll runs that this class exposes
' through I_FORMULARIO: savings-fund refund, profit sharing, special period and two further run
' types. Each entry point checks mTRABAJADOR.CalcularNomina and then calls concept routines in a
' fixed sequence. All the routines share the same mCONCEPTOS collection, so the sequence decides
' which results each later routine can read. The sequences move from perceptions to exempt and
' taxable totals, then to tax and deductions, and end with the electronic-payroll step. Errors are
' shown in a message box that names the routine.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.BASEDATOS.MODELO
Imports LORVAVEX.ESPIRIT.BASEDATOS.LISTADOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL_constantes
Partial Public Class CLS_CRYSTAL_LANRANIA_512
    Implements I_FORMULARIO
#Region "FLUJO NOMINA - CONFIGURACION DE LA EMPRESA"

#Region "1 FONDO DE AHORRO" '--- 1 y 1A
    ''' <summary>
    ''' Only workers with CalcularNomina set are processed; for any other worker no step runs and
    ''' nothing is written.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            If mTRABAJADOR.CalcularNomina Then
                ' The worker refund and the company refund run first, so their amounts are already
                ' in mCONCEPTOS when the perception total is built.
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) ' INCLUIDO
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) ' INCLUIDO
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The perception total runs a second time here, after the exempt and taxable steps
                ' and before the deduction total and the electronic-payroll step.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) ' INCLUIDO
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) ' INCLUIDO
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) ' INCLUIDO
            End If
        Catch ex As Exception
            ' Any exception stops the remaining steps for this worker. It is shown and then
            ' rethrown, so the caller does not save the totals of the steps that ran.
            MessageBox.Show("CLS_CRYSTAL_LANRANIA_512.ProcesarCalculoFondoAhorro : " & ex.Message)
            Throw
        End Try
    End Sub

#End Region

#Region "2 PagoPtu"
    Public Sub ProcesarCalculoPTU(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            If mTRABAJADOR.CalcularNomina Then
                ' The profit-sharing days are computed before the payment routine, which is passed
                ' the same collection.
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                               ' SOLO PRELIMINAR
                p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' This tax step runs after the exempt step and before alimony, so the alimony and
                ' deduction totals can read its result.
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                    ' INCLUIDO
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The two-percent step runs last, after the electronic-payroll step, in both this
                ' run and the special-period run.
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                ' Unlike the other entry points, a worker without CalcularNomina is not simply
                ' skipped: this routine is called for them instead.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_LANRANIA_512.ProcesarCalculoPTU : " & ex.Message)
            Throw
        End Try
    End Sub

#End Region

#Region "3 PeriodoEspecial" '--- INCLUIDO
Public Sub ProcesarCalculoPeriodoEspecial(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina Then
                p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The tax routine is chosen by the Reglamento of concept "29": 80 leads to the
                ' table or projection routines, and 86 leads to the rule-86 routine. Otherwise,
                ' concept "08A" with 86 also leads to the rule-86 routine. For example, "29" at 0
                ' and "08A" at 86 calls d_51x_REGLAMENTO_86_, while if neither value matches, no
                ' tax routine runs.
                If mCONCEPTOS("29").Reglamento = 80 Then
                    ' The period's ISPT table is trimmed first, so " 99 " also matches. With "99",
                    ' gPARAMS02.ISPTProyectaPeriodo picks one of three routines for the values 1,
                    ' 2 or 3, and any other value calls none. Any other table code uses
                    ' d_51_ISPT_SegunTabla.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select
                    Else
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                ElseIf mCONCEPTOS("29").Reglamento = 86 Then
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ElseIf mCONCEPTOS("08A").Reglamento = 86 Then
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                ' Alimony and the deduction total run after whichever tax branch was taken, so
                ' they see the tax amount when one was computed.
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                    ' INCLUIDO
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
            Throw
        End Try
    End Sub

#End Region

#Region "4 Contingencia"
    Public Sub ProcesarCalculoContingencia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try
            If mTRABAJADOR.CalcularNomina Then

            End If
        Catch ex As Exception
            ' Here the error is only shown and not rethrown, so the caller carries on as if the
            ' worker succeeded.
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub
#End Region

#Region "5 Especial2"
    Public Sub ProcesarCalculoEspecial2(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            If mTRABAJADOR.CalcularNomina Then

            End If
        Catch ex As Exception
            ' As in the contingency run, the exception is shown but not rethrown, so the caller
            ' continues.
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub
#End Region

#End Region
End Class
