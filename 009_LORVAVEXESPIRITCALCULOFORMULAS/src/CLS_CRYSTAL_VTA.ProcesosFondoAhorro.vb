' Runs the special payroll runs of the I_FORMULARIO contract for one worker: savings fund return,
' profit sharing (PTU), a special bonus period, and two further entry points. Each entry point
' acts only when the worker's CalcularNomina flag is True. It then calls its steps in a fixed
' order on the shared mCONCEPTOS collection, so later steps act on what earlier ones wrote into
' it. The first three entry points show an error and pass it on. The last two show it and return
' normally.
Imports MinetraCore.v5.Core
Imports LORVAVEX.ESPIRIT.PROCESO.v5.BD
Imports LORVAVEX.ESPIRIT.PROCESO.v5.BD.Bases.v5.Structures
Imports SisNom.BaseDeDatos.SISCOM.GLOBAL
Imports System.Data.SqlClient

Imports LORVAVEX.ESPIRIT.BD.BDUtils
Imports LORVAVEX.ESPIRIT.Database.DataBaseUtils

Partial Public Class CLS_CRYSTAL_VTA
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO


    ''' <summary>
    ''' Savings fund run. The worker return and the company return both run before any of the c_
    ''' steps, so those steps see both. Only these two steps receive the balances, overtime and
    ''' annual collections.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(
               ByVal mTRABAJADOR As CLS_TRABAJADORc,
               ByVal mPERIODO As CLS_PERIODO,
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
               ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
               Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try

            'CALCULO DE FONDO DE AHORRO
            If mTRABAJADOR.CalcularNomina = True Then

                '-------[BUSCAR Y MODIFICAR]-----------------------
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                '------[CONCEPTOS A DESPLEGAR EN CRYSTAL]----------------
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception
            ' The error is shown and passed on to the caller. Steps after the failing one are
            ' skipped for this worker.
            MessageBox.Show("CLS_CRYSTAL_VTA.ProcesarCalculoFondoAhorro : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' PTU run. The days step comes first, then the payment and the compensation step. Of these,
    ''' only the compensation step receives the balances, overtime and annual collections.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(
       ByVal mTRABAJADOR As CLS_TRABAJADORc,
       ByVal mPERIODO As CLS_PERIODO,
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
       ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
    Implements I_FORMULARIO.ProcesarCalculoPTU
        Try


            'CALCULO DE PTU 
            If mTRABAJADOR.CalcularNomina = True Then

                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                ' The two deduction steps run after the perception and exempt steps and before
                ' c_DEDU_DEDUCCIONES_. The deduction summary therefore runs after both of them.
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                ' no calcular al incapacitado
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If


        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_VTA.ProcesarCalculoPTU : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Special period run. It computes bonus concept 29, then the perception, exempt and taxable
    ''' steps. Next comes one tax step chosen from concept 29's Reglamento, then alimony and the
    ''' closing steps.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(
       ByVal mTRABAJADOR As CLS_TRABAJADORc,
       ByVal mPERIODO As CLS_PERIODO,
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
       ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
    Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial

        Try


            'CALCULO ESPECIAL  
            If mTRABAJADOR.CalcularNomina = True Then


                p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'FIJA: BONO 90% + ADICIONAL POR NO USO DE INFONAVIT
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Concept "29" must be present in mCONCEPTOS, since its Reglamento picks the tax
                ' step. Example: Reglamento 80 with Tabla_Ispt " 99 " (trimmed to "99") and
                ' ISPTProyectaPeriodo 2 calls d_51_ISPT_Proyecta. Reglamento 80 with any other
                ' table calls d_51_ISPT_SegunTabla. Reglamento 86 calls d_51x_REGLAMENTO_86_. Any
                ' other Reglamento runs no tax step here.
                If mCONCEPTOS.Item("29").Reglamento = 80 Then
                    ' Trim makes a table code padded with spaces still match "99".
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        ' An ISPTProyectaPeriodo value outside 1 to 3 matches no Case, so no ISPT
                        ' step runs for this worker.
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1 : d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2 : d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3 : d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select
                    Else
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                ElseIf mCONCEPTOS.Item("29").Reglamento = 86 Then
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' Runs for every Reglamento value, after whichever tax step was chosen, or with
                ' none.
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
    ''' Contingency run. When the flag is True the body holds no steps, so no concept is computed.
    ''' </summary>
    Public Sub ProcesarCalculoContingencia(
       ByVal mTRABAJADOR As CLS_TRABAJADORc,
       ByVal mPERIODO As CLS_PERIODO,
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
       ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
    Implements I_FORMULARIO.ProcesarCalculoContingencia


        Try


            If mTRABAJADOR.CalcularNomina = True Then

            End If


        Catch ex As Exception
            ' The error is shown but not rethrown, so the caller carries on as if the run
            ' succeeded.
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Second special run. When the flag is True the body holds no steps, so no concept is
    ''' computed.
    ''' </summary>
    Public Sub ProcesarCalculoEspecial2(
       ByVal mTRABAJADOR As CLS_TRABAJADORc,
       ByVal mPERIODO As CLS_PERIODO,
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
       ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
    Implements I_FORMULARIO.ProcesarCalculoEspecial2


        Try


            If mTRABAJADOR.CalcularNomina = True Then

            End If


        Catch ex As Exception
            ' As in the contingency run, the error is only shown and the caller carries on.
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub

End Class
