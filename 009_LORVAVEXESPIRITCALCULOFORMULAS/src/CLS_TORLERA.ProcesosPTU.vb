' Implements the interface entry points that run payroll calculation steps for one worker in PTU,
' special-period, contingency and second special runs. Each entry point checks the worker's
' CalcularNomina flag and then calls the concept steps in a fixed order, passing the same worker,
' period and concept collection to each. Later steps can therefore read what earlier steps left in
' that collection. Errors are shown in a message box, and only the PTU and special-period paths
' rethrow them.
Imports System.Windows.Forms

Partial Public Class CLS_TORLERA
    Implements I_FORMULARIO

    ''' <summary>
    ''' When CalcularNomina is false, c_NO_CALCULADO_INCAPACITADO runs in place of the whole
    ''' sequence, so such a worker still gets a result.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            If mTRABAJADOR.CalcularNomina Then

                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Here the regulation 86 step always runs, whereas the special-period path picks
                ' it only when concept 29's Reglamento is 86.
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' An exception stops the remaining steps for this worker and shows a message. The
            ' exception is then passed on to the caller.
            MessageBox.Show("CLS_TORLERA.ProcesarCalculoPTU : " & ex.Message)
            Throw

        End Try

    End Sub

    ''' <summary>
    ''' There is no Else branch, so when CalcularNomina is false no step runs at all.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina Then

                p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The PGR1 step comes before the tax step here, which the PTU path does not call.
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Concept 29's Reglamento picks the tax step: 80 takes the ISPT branch, 86 the
                ' regulation 86 step, and any other value skips tax and goes on to pension. A
                ' missing key "29" raises an exception, which the Catch rethrows.
                If mCONCEPTOS.Item("29").Reglamento = 80 Then

                    ' Trim makes a stored "99 " count as "99". Only table code 99 consults the
                    ' global projection setting, and every other code goes to the table-based
                    ' step.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        ' Evaluar el modo de cálculo ISPT según configuración del parámetro ISPTProyectaPeriodo:

                        Select Case gPARAMS02.ISPTProyectaPeriodo

                            ' A setting outside 1 to 3 matches no Case, so no tax step runs.
                            Case 1 ' Modo 1: Cálculo directo ISPT

                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                            Case 2 ' Modo 2: Proyección ISPT

                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                            Case 3 ' Modo 3: Proyección ISPT con subsidio mensual

                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")

                        End Select

                    Else
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If


                ElseIf mCONCEPTOS.Item("29").Reglamento = 86 Then

                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End If


                ' Pension, deductions and check run after whichever tax step ran, or after none.
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            End If


        Catch ex As Exception
            ' The message is shown before Throw, so the caller still receives the original
            ' exception.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
            Throw

        End Try

    End Sub


    ''' <summary>
    ''' Nothing runs even when CalcularNomina is true. An exception is only displayed and not
    ''' rethrown, so the caller carries on.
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
    ''' Same shape as the contingency path: an exception is shown but not passed on.
    ''' </summary>
    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            If mTRABAJADOR.CalcularNomina Then

            End If


        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)

        End Try

    End Sub


End Class
