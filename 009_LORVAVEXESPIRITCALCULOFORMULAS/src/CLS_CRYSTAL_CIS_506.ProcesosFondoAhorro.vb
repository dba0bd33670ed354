' Implements the I_FORMULARIO entry points for special payroll runs: savings-fund return, PTU,
' special period, contingency and a second special run. Each entry point acts only when
' mTRABAJADOR.CalcularNomina is true. It then calls a fixed sequence of concept routines that
' share the same mTRABAJADOR, mPERIODO and mCONCEPTOS objects. In each sequence, the routines for
' individual earnings come before the earnings, exempt and taxable totals, and those come before
' deductions and the electronic payroll step.
Option Explicit On
Option Strict Off

Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_REPARTO
Imports LORVAVEX.Data

Partial Public Class CLS_CRYSTAL_CIS_506
    Implements I_FORMULARIO

#Region " Objetos GLOBALES a la CLase "
#End Region

#Region " Rutinas GLOBALES a la CLase "

    ''' <summary>
    ''' Only the two savings-fund return routines (employee and company) also receive mANUALES,
    ''' mSALDOS and mHORAsEXTRAS. The later steps work from mTRABAJADOR, mPERIODO and mCONCEPTOS
    ''' alone. There is no Else branch, so a worker whose CalcularNomina is false is skipped without
    ''' any call.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro

        Try

            If mTRABAJADOR.CalcularNomina Then

                '--------------------------------------------
                ' TRABAJADOR
                '--------------------------------------------
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' The combined liquidation routine runs after both return routines and before any
                ' totals step.
                p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' c_PERC_PERCEPCIONES_ runs a second time here, after the exempt and taxable steps
                ' and before deductions are totalled.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception
            ' The exception is shown and rethrown, so the caller does not save the totals
            ' written by earlier steps.
            MessageBox.Show("CLS_CRYSTAL_CIS_506.ProcesarCalculoFondoAhorro : " & ex.Message)
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' The PTU run calls the days routine before the payment routine. Unlike the savings-fund and
    ''' special-period runs, a worker with CalcularNomina false is routed to
    ''' c_NO_CALCULADO_INCAPACITADO instead of being skipped.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements FORMULAS.I_FORMULARIO.ProcesarCalculoPTU

        Try

            If mTRABAJADOR.CalcularNomina Then

                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The PTU tax routine comes after the earnings and exempt totals and before the
                ' support pension and the deductions total.
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' c_DOS_POR_CIENTO_SN_ runs last, after the electronic payroll step.
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else

                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception

            MessageBox.Show("CLS_CRYSTAL_CIS_506.ProcesarCalculoPTU : " & ex.Message)
            Throw

        End Try

    End Sub

    ''' <summary>
    ''' The special-period run first computes the assimilated fees and bonus concepts, then totals
    ''' earnings, exempt and taxable amounts. Only after that does it pick a tax routine.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial

        Try

            If mTRABAJADOR.CalcularNomina Then

                p_01B_HonorariosAsimilables(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The tax routine depends on the Reglamento of concept "29". Rule 80 uses either
                ' the ISPT table or a projection, and rule 86 uses d_51x_REGLAMENTO_86_. Any other
                ' value runs no tax routine and continues straight to the support pension.
                If mCONCEPTOS("29").Reglamento = 80 Then

                    ' The table code is trimmed before comparing, so " 99 " matches. For example,
                    ' with rule 80, table "99" and ISPTProyectaPeriodo = 2, d_51_ISPT_Proyecta is
                    ' called.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then

                        ' An ISPTProyectaPeriodo value other than 1, 2 or 3 matches no Case, so no
                        ' tax routine runs for table "99".
                        Select Case gPARAMS02.ISPTProyectaPeriodo

                            Case 1
                                '  P R O Y E C T A  A N U A L

                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                            Case 2
                                '  P R O Y E C T A  P E R I O D O

                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                            ' Case 3 is the only projection that passes an extra argument, the
                            ' fixed value "N".
                            Case 3
                                '  P R O Y E C T A  P E R I O D O
                                '     C O N  S U B S I D I O    S E M A N A L    D E L    I M S S

                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")

                        End Select

                    Else

                        '----------------------------------------
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        '----------------------------------------

                    End If

                ElseIf mCONCEPTOS("29").Reglamento = 86 Then

                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End If

                ' The support pension is computed after whichever tax routine ran, and before
                ' deductions are totalled.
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
    ''' The CalcularNomina branch is empty, so this run changes no concepts. Its handler shows the
    ''' message but does not rethrow, unlike the three runs above.
    ''' </summary>
    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia

        Try

            If mTRABAJADOR.CalcularNomina Then

            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Like the contingency run, the branch is empty and an exception is shown without being
    ''' rethrown.
    ''' </summary>
    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2

        Try

            If mTRABAJADOR.CalcularNomina Then

            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try

    End Sub

#End Region

#Region " Funciones PRIVADAS de la CLase "
#End Region

End Class
