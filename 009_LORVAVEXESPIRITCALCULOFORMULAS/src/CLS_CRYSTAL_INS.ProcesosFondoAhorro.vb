' Runs the worker-level formula chains for the non-ordinary payroll processes (savings fund
' payout, PTU, special period, contingency and "Especial 2") that CLS_CRYSTAL_INS exposes through
' I_FORMULARIO. Each entry point checks mTRABAJADOR.CalcularNomina and then calls a fixed sequence
' of concept formulas that read and fill the shared mCONCEPTOS collection. Individual concepts
' come first, and the total and net steps come after the concepts they add up. Any exception is
' shown in a message box and not rethrown, so the remaining steps for that worker are skipped and
' the caller continues.
#Region "Imports"

Imports ESPIRIT.FORMULAS
Imports LORVAVEX.ESPIRIT.CALCULO.Contratos
Imports LORVAVEX.ESPIRIT.MOD_MENSAJES_ERROR
Imports System.Data.SqlClient

#End Region

Partial Public Class CLS_CRYSTAL_INS
    Implements I_FORMULARIO


#Region "Nominal"


#Region "Fondo de Ahorro"

    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro

        Try

            ' Workers with CalcularNomina false get no concepts from this process and, unlike PTU,
            ' no fallback marker.
            If mTRABAJADOR.CalcularNomina Then

                ' The worker and company savings-fund refunds are the only steps here that receive
                ' the balances, overtime and annual collections, and they must precede the totals
                ' so that those totals include them.
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The taxable perception base runs after the exempt total, and perceptions are
                ' totalled again before deductions and the electronic payroll net are built.
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If


        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_INS.ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try
    End Sub

#End Region

#Region "PTU"


    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try

            If mTRABAJADOR.CalcularNomina Then

                ' PTU days and the gratification are computed before the PTU payment, and all
                ' three come before the perception and exempt totals.
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' PTU tax and the alimony deduction run only after the perception and exempt
                ' totals exist, and before deductions are summed.
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                ' In PTU only, workers excluded from calculation are marked through this formula
                ' instead of being left without concepts.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If


        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_INS.ProcesarCalculoPTU : " & ex.Message)
        End Try
    End Sub

#End Region

#Region "Periodo Especial"

    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try

            If mTRABAJADOR.CalcularNomina Then

                ' The bonus (concept "29") is the only earning calculated for a special period,
                ' and the totals below are built from it.
                p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The bonus concept's Reglamento selects the tax: 80 uses ISPT and 86 uses the
                ' regulation-86 formula. Any other value posts no tax, but the alimony, deduction
                ' and net steps still run.
                If mCONCEPTOS("29").Reglamento = 80 Then
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        ' With period table "99", the global ISPTProyectaPeriodo setting picks the
                        ' ISPT variant. A value other than 1, 2 or 3 matches no Case, so no tax is
                        ' calculated.
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select
                    Else
                        ' Any other table code taxes the period with the table that the period
                        ' itself names.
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


        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub

#End Region

#Region "Contingencia"

    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try

            ' For contingency, only the calculation flag is tested, so no concept is written for
            ' any worker.
            If mTRABAJADOR.CalcularNomina Then

            End If


        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub

#End Region

#Region "Especial 2"

    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try

            ' As with contingency, no formula runs here, whatever the flag's value.
            If mTRABAJADOR.CalcularNomina Then

            End If


        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try

    End Sub

#End Region

#End Region


End Class
