' Runs the special payroll runs (savings-fund return, PTU, a special period and two other entry
' points) for one worker through the I_FORMULARIO interface. Every entry point takes the same
' worker, period, concept, balance, overtime and annual collections, and does its work only when
' the worker's CalcularNomina flag is true. The steps share state through mCONCEPTOS: each routine
' works on that collection, so the earnings steps come first and the perception, exemption,
' deduction and net-pay totals follow in a fixed order. Errors go to a message box, and three of
' the entry points then rethrow them.
Imports ConsoftCore.V5._2._5._2.Converter
Imports ConsoftCore.V5._2._5._2.DateHelper.Fechas
Imports System.Data.OleDb
Imports ConsoftLogic.V5._2._5._2
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.PROCNASA.CLASSLIB.FECHAS
Imports LORVAVEX.PROCNASA.CLASSLIB.DB

Partial Public Class CLS_RENVOTIX
    Implements I_FORMULARIO

#Region "FUNCIONES PTR FONDO AHORRO CTMS"
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
           ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
           ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro

        Try
            ' When CalcularNomina is false, this method leaves mCONCEPTOS untouched for the
            ' worker.
            If mTRABAJADOR.CalcularNomina Then   'Si se calcula la nómina general
                ' The two p_44 steps run before any c_ totals step so that those totals read their
                ' results from the shared mCONCEPTOS.
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)    'OK
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)  'OK
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' c_CHEQ_NOMINA_ELECTRONICA_ runs after c_DEDU_DEDUCCIONES_ here and in the other
                ' runs, so it sees the final deduction total.
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' A failing step stops the steps after it for this worker. The error is shown and
            ' rethrown, so the caller does not go on with uncomputed totals.
            MessageBox.Show("CLS_RENVOTIX.ProcesarCalculoFondoAhorro : " + ex.Message)
            Throw
        End Try
    End Sub
#End Region

#Region "FUNCIONES PARA NOMINA PTU CTMS"
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
       ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU

        Try
            ' Unlike the savings-fund run, a worker with CalcularNomina false is not skipped: the
            ' Else branch calls c_NO_CALCULADO_INCAPACITADO instead.
            If mTRABAJADOR.CalcularNomina Then
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)  'OK
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '-FUNCIONES PARA SINGLEDATA Y CALCULO NUEVO CTMS
                p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                'FUNCIONES PARA SINGLEDATA
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The Reglamento 86 PTU step comes after the exemption totals and before
                ' c_DEDU_DEDUCCIONES_, so its result counts in the deduction total.
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' c_DOS_POR_CIENTO_SN_ is the last step, after the net-pay step, in both the PTU
                ' and special-period runs.
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_RENVOTIX.ProcesarCalculoPTU : " + ex.Message)
            Throw
        End Try
    End Sub
#End Region

#Region "FUNCIONES PARA AGUINALDO CTMS"

    '*** SIN  RETENCION ***
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial

        Try
            If mTRABAJADOR.CalcularNomina Then
                p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                'FUNCIONES PARA SINGLEDATA
                p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The tax step is chosen by the Reglamento of concept "29". For example,
                ' Reglamento 80 with Tabla_Ispt "99" and ISPTProyectaPeriodo 2 calls
                ' d_51_ISPT_Proyecta. If concept "29" has neither 80 nor 86 and concept "08A" is
                ' not 86, no tax step runs.
                If mCONCEPTOS("29").Reglamento = 80 Then

                    ' Trim lets a padded table code such as "99 " still take the projection
                    ' branch.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                            ' With any ISPTProyectaPeriodo other than 1, 2 or 3, no tax routine
                            ' runs even though the table is "99".
                            Case Else
                        End Select
                    Else
                        ' Any table code other than "99" uses d_51_ISPT_SegunTabla, whatever
                        ' gPARAMS02 holds.
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                ElseIf mCONCEPTOS("29").Reglamento = 86 Then
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ElseIf mCONCEPTOS("08A").Reglamento = 86 Then
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                ' Alimony and the later totals run whichever tax branch was taken, including when
                ' no tax step ran.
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

    '*** CON RETENCION ***
    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia

        Try
            If mTRABAJADOR.CalcularNomina Then

            End If
        Catch ex As Exception
            ' This handler does not rethrow, so after the message the caller goes on as if the
            ' call had succeeded.
            MessageBox.Show("ProcesarCalculoContingencia : " + ex.Message)
        End Try
    End Sub

    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2

        Try
            If mTRABAJADOR.CalcularNomina Then

            End If
        Catch ex As Exception
            ' As in ProcesarCalculoContingencia, the error is only shown and is not passed to the
            ' caller.
            MessageBox.Show("ProcesarCalculoEspecial2 : " + ex.Message)
        End Try
    End Sub

#End Region

End Class
