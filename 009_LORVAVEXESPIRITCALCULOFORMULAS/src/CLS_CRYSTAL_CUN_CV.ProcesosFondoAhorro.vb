' Runs the special payroll calculations for one worker through five I_FORMULARIO entry points:
' savings fund return, profit-sharing (PTU), special period, contingency and a second special run.
' Each entry point checks mTRABAJADOR.CalcularNomina and then calls a fixed chain of concept
' routines. Every routine in a chain receives the same mCONCEPTOS collection, and the p_ and d_
' routines are placed ahead of the c_ routines that follow them. The special period run also picks
' its ISPT routine from the period's table code and the gPARAMS02.ISPTProyectaPeriodo setting. The
' contingency and second special entry points run no steps.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.LOGIC.CLS_FUNCIONES_PUBLICAS
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.LOGIC.MOD_SQL_QRY

Partial Public Class CLS_CRYSTAL_CUN_CV
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes the worker and company savings fund returns first, then the c_ routines in order.
    ''' When CalcularNomina is False, nothing is written to mCONCEPTOS.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro

        ' Any exception is shown in a message box and passed on to the caller, so the results of
        ' the steps that already ran are not taken as a finished run.
        Try
            If mTRABAJADOR.CalcularNomina = True Then
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' c_PERC_PERCEPCIONES_ runs a second time here, after c_PGR1_PERCEPCION_GRAVADA_,
                ' so it works on mCONCEPTOS as the steps above have left it.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_CUN_CV.ProcesarCalculoFondoAhorro : " & ex.Message)
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Unlike the other entry points, a worker with CalcularNomina False is not simply skipped: the
    ''' Else branch still calls c_NO_CALCULADO_INCAPACITADO for that worker.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try

            If mTRABAJADOR.CalcularNomina = True Then

                ' PTU days are computed before the PTU payment and the CCT compensation. The
                ' perception and exempt steps run before d_51x_REGLAMENTO_86_PTU_ and
                ' d_55_PENSION_ALIMENTICIA_, which in turn come before the deduction total.
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_CUN_CV.ProcesarCalculoPTU : " & ex.Message)
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Commissions, CCT compensation and bonus 29 are computed before the perception, exempt and
    ''' taxed steps. All of these come before the ISPT choice and the later deductions.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try

            If mTRABAJADOR.CalcularNomina = True Then
                p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Reads concept 29's Reglamento after p_29_BONO_ has run. Only a value of 86
                ' triggers d_51x_REGLAMENTO_86_, and that call comes before the ISPT choice below.
                If mCONCEPTOS.Item("29").Reglamento = 86 Then
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                ' Trim makes a code stored as " 99" or "99 " count as "99". With "99", the ISPT
                ' routine comes from gPARAMS02.ISPTProyectaPeriodo: 1, 2 or 3 select one of three
                ' routines. Any other value, such as 0, leaves this step without an ISPT call. Any
                ' other table code goes to d_51_ISPT_SegunTabla.
                If mPERIODO.Tabla_Ispt.Trim() = "99" Then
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

                ' These deductions and the closing c_ steps run whichever ISPT branch was taken.
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_68_RESPONSABILIDADES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_68A_DESCUENTO_DENTISTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_72_FUNCIONARIOS_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial: " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The body under the CalcularNomina check is empty, so a call has no effect on the
    ''' collections. The handler shows the message but does not rethrow, so unlike the first three
    ''' entry points an exception here does not reach the caller.
    ''' </summary>
    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try
            If mTRABAJADOR.CalcularNomina = True Then

            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Same shape as ProcesarCalculoContingencia: no steps run, and an exception is only shown, not
    ''' passed on.
    ''' </summary>
    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            If mTRABAJADOR.CalcularNomina = True Then

            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub
End Class
