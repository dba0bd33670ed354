' Runs the profit-sharing and other special payroll calculations for one worker in one period, as
' the entry points this class exposes through I_FORMULARIO. Each method calls a fixed sequence of
' concept routines that share the same worker, period and concept collection, so a later routine
' sees whatever the earlier ones left behind. Reordering the calls can therefore change the
' results. A failure in any routine stops that worker's sequence and is reported in a message box.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.INVERT
Imports LORVAVEX.ESPIRIT.ERP
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_SHAM
    Implements I_FORMULARIO

#Region "Methods"
    ''' <summary>
    ''' Procesa el calculo del fondo de Ahorro para el trabajador
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                                  ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        ' Any exception stops the remaining steps for this worker. It is shown in a message
        ' box and rethrown, so the caller does not keep a half-computed worker.
        Try
            ' Only workers whose CalcularNomina flag is True are processed. For any other worker
            ' the method returns without running a routine or raising an error.
            If mTRABAJADOR.CalcularNomina Then
                ' These two routines run first and are the only ones here that receive the savings
                ' balances, overtime and annual collections. The four summary routines that follow
                ' get only the worker, period and concepts, so they must come after both returns.
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_CIS.ProcesarCalculoFondoAhorro : " & ex.Message)
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Proceso de la Participacion de Utilidades
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                                      ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        ' The shape matches the savings-fund method, except that a worker who is not flagged for
        ' calculation still goes through the Else branch instead of being skipped.
        Try
            '---------- Calculado para el trabajador
            If mTRABAJADOR.CalcularNomina Then

                ' The days routine comes before the payment routine, and the perceptions and
                ' exempt totals come before the deductions. The two specific deductions
                ' (regulation 86 for profit sharing and alimony) run before c_DEDU_DEDUCCIONES_,
                ' and the electronic payroll and two-percent routines run last.
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'Se toma en cuenta al trabajador incapacitado para que no tenga problemas 
                'con el concepto de DIAS LABORADOS y DIAS A PAGAR
            Else
                ' Only this method handles unflagged workers. The other methods in this class do
                ' nothing for them.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_CIS.ProcesarCalculoPTU : " & ex.Message)
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Computes a bonus-type special period. Concept "29" is processed first, and its Reglamento
    ''' value then chooses how tax is calculated before the shared deduction and closing routines
    ''' run.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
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

                ' A Reglamento of 80 selects a tax calculation, 86 selects the regulation-86
                ' routine, and any other value skips tax entirely while the deduction steps below
                ' still run.
                If mCONCEPTOS("29").Reglamento = 80 Then
                    ' The table code is trimmed before comparison, so a padded value such as " 99
                    ' " still takes the projection branch.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        ' The projection mode comes from the global parameters, not from the
                        ' worker or period. A value other than 1, 2 or 3 matches no Case, so no
                        ' tax routine runs and no error is raised.
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                'Calcula el Isr para periodo especial
                                'haciendo la proyeccion multiplicando por 4                                 
                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                'variante sin el CALCULO 2 para tomar en cuenta
                                'la variante de que solo calcula el periodo
                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            ' This variant is the only one given an extra argument, the literal
                            ' "N".
                            Case 3
                                'variante sin el CALCULO 2 y considerando los subsidios 
                                'como un mes para toda la valuacion
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select
                    Else
                        'Calcula el Isr de acuerdo a la tabla p_48_Ajuste_ISPT
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                Else
                    ' This is checked only when Reglamento is not 80, so regulation 86 and the
                    ' table-based tax can never both run for the same worker.
                    If mCONCEPTOS("29").Reglamento = 86 Then
                        d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                End If
                ' These closing steps run whichever tax branch was taken, including none.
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
    ''' Shares the entry-point signature of the other methods so it can be called through
    ''' I_FORMULARIO. Its catch shows the message but, unlike the three methods above, does not
    ''' rethrow.
    ''' </summary>
    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try
            If mTRABAJADOR.CalcularNomina Then
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Has the same structure and exception handling as ProcesarCalculoContingencia.
    ''' </summary>
    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            If mTRABAJADOR.CalcularNomina Then
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub

#End Region


End Class
