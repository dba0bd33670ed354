' Implements the I_FORMULARIO entry points for special payroll runs: savings-fund refund, PTU,
' special period, contingency and a second special run. Every entry checks
' mTRABAJADOR.CalcularNomina, then calls its concept routines in a fixed order on the same
' mCONCEPTOS collection for that worker and period. In the runs that post concepts, the p_ and d_
' routines come first and the c_ summary routines (percepciones, exentos, gravada, deducciones,
' cheque) follow. The first three entries show a message box and rethrow on error, while the last
' two only show the message.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.UTILIDADES.USO_Publicas
Imports LORVAVEX.CALCULO.FORMULAS.USO_Publicas
Imports MinetraCore.v5._2._5._2
Partial Public Class CLS_ALMEVEL : Implements I_FORMULARIO
   ''' <summary>
   ''' Runs only when CalcularNomina is true; otherwise nothing is posted for this worker. Any
   ''' exception stops the remaining steps, shows a message box and is passed on to the caller.
   ''' </summary>
   Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
       Try
           If mTRABAJADOR.CalcularNomina Then
               Call p_28_INTERESES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               ' Only the two p_44 refund steps receive mANUALES, mSALDOS and mHORAsEXTRAS. Every
               ' other routine in this file gets just the worker, period and concepts.
               Call p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
               Call p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
               Call p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

               Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               ' c_PERC_PERCEPCIONES_ runs a second time here, after the exempt and taxable steps
               ' and before deductions. Removing either call changes what the later steps are run
               ' against.
               Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

               Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
           End If
       Catch ex As Exception
           MessageBox.Show("ProcesarCalculoFondoAhorro : " & ex.Message)
           Throw
       End Try
   End Sub
   Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
       Try
           If mTRABAJADOR.CalcularNomina Then
               Call p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               Call p_31A_COMPENSACION_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

               ' Here the exempt step comes before d_51x and the percepciones total. In the
               ' savings-fund run, by contrast, percepciones runs first.
               Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               Call d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


               Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

               ' c_DOS_POR_CIENTO_SN_ is called only in the PTU run, and only after the cheque
               ' step.
               Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

           Else
               ' The PTU run is the only entry with an else branch. A worker with CalcularNomina
               ' false still gets c_NO_CALCULADO_INCAPACITADO called.
               Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
           End If
       Catch ex As Exception
           MessageBox.Show("ProcesarCalculoPTU : " & ex.Message)
           ' As in the savings-fund run, the exception is rethrown after the message, so the
           ' caller sees the failure.
           Throw
       End Try
   End Sub
   Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
       Try
           If mTRABAJADOR.CalcularNomina Then


               ' Percepciones runs once here, before the exempt and taxable steps, with no second
               ' pass.
               Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

               Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

               Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
           End If
       Catch ex As Exception
           MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
           Throw
       End Try
   End Sub
   Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
       Try
           If mTRABAJADOR.CalcularNomina Then
           End If
       Catch ex As Exception
           ' There is no Throw here, unlike the first three entries. An error is only shown, and
           ' the caller continues as if the call succeeded.
           MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
       End Try
   End Sub
   Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
       Try
           If mTRABAJADOR.CalcularNomina Then
           End If
       Catch ex As Exception
           ' As in the contingency entry, the error is shown but not rethrown.
           MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
       End Try
   End Sub
End Class
