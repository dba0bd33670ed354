' Implements the savings-fund, profit-sharing (PTU), special-period, contingency and second
' special calculations of I_FORMULARIO for one worker in one period. Each method acts only when
' the worker's CalcularNomina flag is true, and then calls concept routines in a fixed order.
' Those routines share their results through mCONCEPTOS, so later totals read what earlier steps
' filled in. A failure is shown in a message box, and the first three methods then rethrow it.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System.Windows.Forms
Imports MinetraLogic.MOD_CALCULO

Partial Public Class CLS_PELRELIA_033
	Implements I_FORMULARIO
	
	''' <summary>
	''' The worker and company fund returns run first, so the totals that follow include them;
	''' mSALDOS, mHORAsEXTRAS and mANUALES are passed only to those two return routines.
	''' </summary>
	Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            With mTRABAJADOR
                If .CalcularNomina Then
                    p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' This first perceptions pass runs before the exempt and taxable steps.
                    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Perceptions are recomputed after the exempt and taxable steps, so this total
                    ' reflects mCONCEPTOS as those steps left it; unlike PTU and the special
                    ' period, no tax or pension deduction is computed before the deductions total.
                    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
            End With
        Catch exp As Exception
            ' The error is shown and passed on, so the caller does not keep the steps already run.
            MessageBox.Show("CLS_PELRELIA_033.ProcesarCalculoFondoAhorro : " & exp.Message)
            Throw
        End Try
    End Sub

	''' <summary>
	''' PTU days come first, then the compensation and PTU payment, and only then the perception and
	''' exempt totals that the regulation 86 PTU deduction follows.
	''' </summary>
	Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            With mTRABAJADOR
                If .CalcularNomina Then
                    c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' This deduction runs after the perception and exempt totals, so it sees both;
                    ' the pension deduction comes next, and the deductions total comes after both.
                    d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Else
                    ' Only this method handles a worker with CalcularNomina false; the others do
                    ' nothing in that case.
                    c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
            End With
        Catch exp As Exception
            MessageBox.Show("CLS_PELRELIA_033.ProcesarCalculoPTU : " & exp.Message)
            Throw
        End Try
    End Sub

	''' <summary>
	''' The bonus is computed first; its concept "29" then decides which tax routine runs, after the
	''' perception, exempt and taxable totals are in place.
	''' </summary>
	Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina Then
                p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Reglamento 80 selects the ISPT path and 86 the regulation 86 path; any other
                ' value computes no tax here, but the pension, deductions and two percent steps
                ' still run.
                If mCONCEPTOS("29").Reglamento = 80 Then
                    ' Only a trimmed table code of "99" reaches the projection choice; any other
                    ' code uses the period's own table.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        ' Values 1, 2 and 3 pick the plain, projected and
                        ' projected-with-monthly-subsidy ISPT routines; any other value computes
                        ' no tax.
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1 : d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2 : d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3 : d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select
                    Else
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                ElseIf mCONCEPTOS("29").Reglamento = 86 Then
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch exp As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & exp.Message)
            Throw
        End Try
    End Sub

	''' <summary>
	''' Only CalcularNomina is read here, and no concept is computed either way; an exception is
	''' shown but not rethrown, unlike the three methods above.
	''' </summary>
	Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try
            If mTRABAJADOR.CalcularNomina Then
            End If
        Catch exp As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " & exp.Message)
        End Try
    End Sub

	''' <summary>
	''' Works the same way as the contingency method: no concept is computed, and an error is only
	''' shown in a message box.
	''' </summary>
	Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            If mTRABAJADOR.CalcularNomina Then
            End If
        Catch exp As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & exp.Message)
        End Try
    End Sub
End Class
