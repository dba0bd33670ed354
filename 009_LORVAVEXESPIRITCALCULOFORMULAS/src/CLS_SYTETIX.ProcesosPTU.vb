' Runs the per-worker payroll calculation for the PTU, special-period, contingency and second
' special runs, each an I_FORMULARIO entry point with the same parameters. Each method checks
' mTRABAJADOR.CalcularNomina and, when it is true, calls a fixed sequence of concept routines from
' this partial class. All of those routines receive the same mCONCEPTOS collection, so the call
' order fixes what each step finds there from earlier steps. Errors are shown in a message box,
' and the PTU and special-period methods also rethrow them.
Imports ESPIRIT
Imports System.Windows.Forms
Partial Public Class CLS_SYTETIX
    Implements I_FORMULARIO


    Public Sub ProcesarCalculoPTU(
    ByVal mTRABAJADOR As CLS_TRABAJADORc,
     ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
     ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU

        Try

            ' When CalcularNomina is false, none of the PTU steps run and only
            ' c_NO_CALCULADO_INCAPACITADO is called, with the same collection.
            If mTRABAJADOR.CalcularNomina Then

                ' c_DPTU_DIAS_PTU_ runs first, and p_31_PTU_PAGO_ is the only step in this
                ' sequence that also receives mANUALES.
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_31A_COMPENSACION_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Here c_EXEN_EXENTOS_NOMINA_ runs before c_PERC_PERCEPCIONES_, while
                ' ProcesarCalculoPeriodoEspecial calls them the other way round.
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51B_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_56_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' c_DEDU_DEDUCCIONES_ comes after both d_ steps, and c_CHEQ_NOMINA_ELECTRONICA2_
                ' comes after all the steps above.
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' c_DOS_POR_CIENTO_SN_ is the last step and appears only in the PTU sequence.
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                'No se calcula salarios para los incapacitados.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception
            ' The error is shown and then rethrown, so the caller does not go on. Concepts already
            ' set in mCONCEPTOS by earlier steps stay, and the later steps are skipped for this
            ' worker.
            MessageBox.Show("ProcesarCalculoPTU : " & ex.Message)
            Throw
        End Try

    End Sub

    Public Sub ProcesarCalculoPeriodoEspecial(
        ByVal mTRABAJADOR As CLS_TRABAJADORc,
         ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
         ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial

        Try

            ' When CalcularNomina is false, nothing is calculated for the worker in this run.
            If mTRABAJADOR.CalcularNomina Then

                c_DVIG_DiasTrabajadosContingencia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The literal "N" is passed as the fourth argument, and p_24_PremioProduccion is
                ' the only step in this sequence given mANUALES.
                p_01C_Sueldo_Contingencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, "N")
                p_24_PremioProduccion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            Else



            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
            ' Throw without an argument keeps the original stack trace, so the caller gets the
            ' same exception after the message is shown.
            Throw
        End Try

    End Sub

    Public Sub ProcesarCalculoContingencia(
         ByVal mTRABAJADOR As CLS_TRABAJADORc,
         ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
         ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia

        Try

            If mTRABAJADOR.CalcularNomina Then




            Else


            End If

        Catch ex As Exception
            ' This catch shows the message but does not rethrow, so the caller continues with no
            ' sign of the error.
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try

    End Sub

    Public Sub ProcesarCalculoEspecial2(
        ByVal mTRABAJADOR As CLS_TRABAJADORc,
         ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
         ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2

        Try

            If mTRABAJADOR.CalcularNomina Then


            Else


            End If


        Catch ex As Exception
            ' As in ProcesarCalculoContingencia, the error is only shown and the method returns
            ' normally.
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try

    End Sub

End Class
