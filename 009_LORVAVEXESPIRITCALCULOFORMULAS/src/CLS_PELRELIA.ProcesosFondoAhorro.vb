' Runs the calculation sequences for the non-ordinary period types that I_FORMULARIO requires of
' CLS_PELRELIA: fondo de ahorro, PTU and periodo especial. Each entry point acts only when
' mTRABAJADOR.CalcularNomina is true. It then passes the same worker, period and mCONCEPTOS
' collection through a fixed chain of routines, so later routines see whatever earlier ones left
' in that collection. The chain runs the specific p_ concepts first, then the c_PERC/c_EXEN/c_PGR1
' totals, then the d_ deductions, then c_DEDU_DEDUCCIONES_, and ends with
' c_CHEQ_NOMINA_ELECTRONICA_. Any exception is caught per call and shown in a message box, so the
' caller is never told of the failure.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO

Partial Public Class CLS_PELRELIA
    Implements I_FORMULARIO

#Region "Procesamiento del Calculo para periodos normales"

    ''' <summary>
    ''' Only the two devolución routines receive mANUALES, mSALDOS and mHORAsEXTRAS; every later
    ''' step works from the worker, the period and mCONCEPTOS alone.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro

        Try
            ' When CalcularNomina is false this method does nothing for the worker, unlike
            ' ProcesarCalculoPTU, which has an Else branch.
            If mTRABAJADOR.CalcularNomina Then
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' c_PERC_PERCEPCIONES_ runs a second time here, after c_EXEN_EXENTOS_NOMINA_ and
                ' c_PGR1_PERCEPCION_GRAVADA_. Moving or dropping either call changes what each of
                ' these steps finds in mCONCEPTOS.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Deductions are totalled only after all perception totals.
                ' c_CHEQ_NOMINA_ELECTRONICA_ stays last so that it sees both sides.
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' An exception from any step skips the remaining steps for this worker. The message
            ' box blocks until it is dismissed.
            Windows.Forms.MessageBox.Show("CLS_PELRELIA.ProcesarCalculoFondoAhorro : " + ex.Message)
        End Try

    End Sub

    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            If mTRABAJADOR.CalcularNomina Then

                ' c_DPTU_DIAS_PTU_ runs ahead of p_31_PTU_PAGO_, so the days concept is already in
                ' mCONCEPTOS when the payment step runs.
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' d_51x_REGLAMENTO_86_PTU_ comes after the perception and exento totals and before
                ' d_55_PENSION_ALIMENTICIA_ and c_DEDU_DEDUCCIONES_.
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS) ''1 REPORTE ESPECIAL DEL 2 POR CIENTO ---- REPORTE QUE OBTIENE LOS TRABAJADORES CON APORTACION DEL 2 POR CIENTO
            Else
                ' A worker with CalcularNomina false still gets c_NO_CALCULADO_INCAPACITADO here;
                ' the other entry points leave such a worker untouched.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("CLS_PELRELIA.ProcesarCalculoPTU : " + ex.Message)
        End Try

    End Sub

    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina Then
                p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The deduction route depends on the Reglamento of concept "29", the concept that
                ' p_29_BONO_ has just handled, so "29" must exist in mCONCEPTOS. If the Reglamento
                ' is neither 80 nor 86, no d_51 routine runs and processing goes straight to
                ' d_55_PENSION_ALIMENTICIA_.
                If mCONCEPTOS.Item("29").Reglamento = enumReglamento.Reglamento_80 Then
                    ' Trim makes a padded value such as " 99 " match. Any other table code, for
                    ' example "01", goes to d_51_ISPT_SegunTabla instead.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        ' The global MOD_GLOBAL.gPARAMS02.ISPTProyectaPeriodo applies the same
                        ' choice to every worker. With value 2 the call is d_51_ISPT_Proyecta. A
                        ' value outside 1 to 3, such as 0, matches no Case, so no d_51 routine
                        ' runs.
                        Select Case MOD_GLOBAL.gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                ' Case 3 is the only route that passes an extra argument, the
                                ' literal "N".
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select
                    Else
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                ElseIf mCONCEPTOS.Item("29").Reglamento = enumReglamento.Reglamento_86 Then
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                ' d_55_PENSION_ALIMENTICIA_ runs after whichever d_51 route was taken, or none,
                ' and before c_DEDU_DEDUCCIONES_ totals the deductions.
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS) ''1 REPORTE ESPECIAL DEL 2 POR CIENTO ---- REPORTE QUE OBTIENE LOS TRABAJADORES CON APORTACION DEL 2 POR CIENTO
            End If
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("ProcesarCalculoPeriodoEspecial : " + ex.Message)
        End Try

    End Sub

    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try
            If mTRABAJADOR.CalcularNomina Then
            End If
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("ProcesarCalculoContingencia : " + ex.Message)
        End Try
    End Sub

    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            If mTRABAJADOR.CalcularNomina Then
            End If

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("ProcesarCalculoEspecial2 : " + ex.Message)
        End Try
    End Sub

#End Region


End Class
