' Runs the concept calculations for one worker in the special payroll runs: year-end bonus,
' savings-fund return, PTU, special period and two further entry points, each implementing
' I_FORMULARIO. Every entry point checks the worker's CalcularNomina flag and then calls a fixed
' sequence of concept routines. The sequence first adds the run's own income concept, then
' rebuilds the income, exempt and taxed totals, then runs tax, deduction, net-pay and payroll-tax
' steps. Each step receives the same worker, period and concept collection, so results a step
' stores there are what the later steps find. The last two entry points read the flag and make no
' calls.
#Region "Imports"

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT

Imports MinetraLogic.v5.BuildConceptos.MOD_GLOBAL_Construye

Imports MinetraLogic.v5.FORMULAS.MODULO.SUPER_NET
Imports MinetraLogic.v5.FORMULAS.CLASES

Imports MinetraLogic.v5.FORMULAS.CLASES.CLS_PERIODO
Imports MinetraLogic.v5.FORMULAS.CLASES.CLS_TRABAJADORc

Imports MinetraLogic.v5.BASECALC.CLASES.CLS_TIEMPoEXTRA_COLLECTION
Imports MinetraLogic.v5.FORMULAS.CLASES.CLS_COLLECTION_CONCEPTOS
Imports MinetraLogic.v5.FORMULAS.CLASES.CLS_SALDOS_COLLECTION

Imports MinetraLogic.v5.fechas.Dias

Imports System.Windows.Forms

#End Region

Partial Public Class CLS_BELRETRO : Implements I_FORMULARIO

    ''' <summary>
    ''' Builds concept 30 from the annual collection and rebuilds the totals. It then picks the tax
    ''' routine from concept 30's Reglamento and applies the annual tax adjustment. Last come the
    ''' deductions, the net and the payroll-tax figures.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        mSALDOS As CLS_SALDOS_COLLECTION,
                                        mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        ' Any exception ends the remaining steps. Steps that already ran keep whatever they
        ' stored, and the error is shown but not rethrown, so the caller gets a normal return.
        Try
            With mTRABAJADOR
                ' Workers with CalcularNomina False skip every calculation and only go through
                ' c_NO_CALCULADO_INCAPACITADO in the Else branch.
                If .CalcularNomina Then

                    ' -->[30] AGUINALDO
                    p_30_AGUINALDO_(mTRABAJADOR,
                                    mPERIODO,
                                    mCONCEPTOS,
                                    mANUALES)
                    ' -->percepciones
                    c_PERC_PERCEPCIONES_(mTRABAJADOR,
                                         mPERIODO,
                                         mCONCEPTOS)
                    ' -->EXENTOS
                    c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR,
                                           mPERIODO,
                                           mCONCEPTOS)
                    ' -->PERCEPCIONES GRABADAS DE NOMINA
                    c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR,
                                               mPERIODO,
                                               mCONCEPTOS)

                    ' -->[51]  ISPT
                    If mCONCEPTOS.Item("30").Reglamento = 80 Then
                        ' Reached only when concept 30 has Reglamento 80; any other Reglamento
                        ' than 80 or 86 runs no tax routine here. ISPTProyectaPeriodo picks the
                        ' method: 1 taxes the taxed amounts of this period alone, 2 and 3 use the
                        ' projecting routines. A value outside 1 to 3 matches no Case, so no tax
                        ' is calculated; with 2, for example, only d_51_ISPT_Proyecta runs.
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1 ' -->calcula ISPT
                                '-->calcula ISPT normal no proyecta sino toma las gravadas del
                                '-->periodo que se esta calculando
                                d_51_ISPT_(mTRABAJADOR,
                                           mPERIODO,
                                           mCONCEPTOS,
                                           mANUALES)
                            ' Same arguments as case 1, including the annual collection, so the
                            ' projecting variant has the year's concepts available.
                            Case 2  '-->proyeccion normal
                                d_51_ISPT_Proyecta(mTRABAJADOR,
                                                   mPERIODO,
                                                   mCONCEPTOS,
                                                   mANUALES)
                            ' Differs from case 2 only in the routine called.
                            Case 3  '-->proyeccion normal
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR,
                                                          mPERIODO,
                                                          mCONCEPTOS,
                                                          mANUALES)
                        End Select
                    ElseIf mCONCEPTOS.Item("30").Reglamento = 86 Then ' -->Reglamento 86
                        ' The Reglamento 86 routine receives no annual collection, unlike the
                        ' three Reglamento 80 variants.
                        d_51x_REGLAMENTO_86_(mTRABAJADOR,
                                             mPERIODO,
                                             mCONCEPTOS)
                    End If

                    ' -->[51]  ISPT
                    d_51D_AjusteAnualIspt(mTRABAJADOR,
                                          mPERIODO,
                                          mCONCEPTOS,
                                          mANUALES,
                                          mSALDOS,
                                          mHORAsEXTRAS)

                    ' -->[55] DEDUCCIONES
                    ' -->55.1 PENSION_ALIMENTICIA
                    d_55_PENSION_ALIMENTICIA_(mTRABAJADOR,
                                              mPERIODO,
                                              mCONCEPTOS)

                    '-->90 ANTICIPOS DE NOMINA
                    d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR,
                                               mPERIODO,
                                               mCONCEPTOS)

                    ' -->[100] DEDUCCIONES_DEDUCCIONES
                    c_PERC_PERCEPCIONES_(mTRABAJADOR,
                                         mPERIODO,
                                         mCONCEPTOS)
                    '-->deducciones
                    c_DEDU_DEDUCCIONES_(mTRABAJADOR,
                                        mPERIODO,
                                        mCONCEPTOS)
                    ' -->[0Z] NOMINA ELECTRONICA
                    c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR,
                                               mPERIODO,
                                               mCONCEPTOS)
                    ' -->PARA LAS consultas del 2%
                    ' -->2% X DESC SOBRE NOMINA
                    c_DOS_POR_CIENTO_SN_(mTRABAJADOR,
                                         mPERIODO,
                                         mCONCEPTOS)
                Else
                    ' No tax, deduction or net step runs for this worker in this run.
                    c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR,
                                                mPERIODO,
                                                mCONCEPTOS)
                End If
            End With
        Catch ex As Exception
            ' The class and method name in front of the message identify which entry point failed,
            ' since all of them catch in the same way.
            MessageBox.Show("CLS_BELRETRO.ProcesarCalculoAguinaldo : " & ex.Message)
        End Try
    End Sub

    '-->NO APLICA FONACOT

    Public Sub ProcesarCalculoFondoAhorro(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mSALDOS As CLS_SALDOS_COLLECTION,
                                          mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                          mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        ' Unlike the bonus and PTU runs, this run has no tax step and no payroll-tax step.
        Try
            With mTRABAJADOR
                ' There is no Else branch, so a worker with CalcularNomina False gets no call at
                ' all here, not even c_NO_CALCULADO_INCAPACITADO.
                If .CalcularNomina Then
                    ' The worker part runs first and the employer part second, both with balances
                    ' and overtime. p_44Z_LIQFAEMPTRAB_ follows only after both have run. The
                    ' income totals are rebuilt only after all three.
                    p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR,
                                                mPERIODO,
                                                mCONCEPTOS,
                                                mANUALES,
                                                mSALDOS,
                                                mHORAsEXTRAS)

                    ' Receives the same six arguments as the worker part.
                    p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR,
                                                   mPERIODO,
                                                   mCONCEPTOS,
                                                   mANUALES,
                                                   mSALDOS,
                                                   mHORAsEXTRAS)
                    '-->44Z
                    p_44Z_LIQFAEMPTRAB_(mTRABAJADOR,
                                        mPERIODO,
                                        mCONCEPTOS)
                    ' -->percepciones
                    c_PERC_PERCEPCIONES_(mTRABAJADOR,
                                         mPERIODO,
                                         mCONCEPTOS)
                    ' -->EXENTOS
                    c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR,
                                           mPERIODO,
                                           mCONCEPTOS)
                    ' -->PERCEPCIONES GRABADAS DE NOMINA
                    c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR,
                                               mPERIODO,
                                               mCONCEPTOS)
                    ' -->[100] DEDUCCIONES_DEDUCCIONES
                    c_PERC_PERCEPCIONES_(mTRABAJADOR,
                                         mPERIODO,
                                         mCONCEPTOS)
                    '-->deducciones
                    c_DEDU_DEDUCCIONES_(mTRABAJADOR,
                                        mPERIODO,
                                        mCONCEPTOS)
                    ' -->[0Z] NOMINA ELECTRONICA
                    c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR,
                                               mPERIODO,
                                               mCONCEPTOS)
                End If
            End With
        Catch ex As Exception
            ' The class and method name in front of the message tell this failure apart from the
            ' other entry points.
            MessageBox.Show("CLS_BELRETRO.ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try
    End Sub

    '-->NO APLICA FONACOT al ahorro
    '-->NO APLICA FONACOT al aguinaldo

    '-->NO APLICA FONACOT

    Public Sub ProcesarCalculoPTU(mTRABAJADOR As CLS_TRABAJADORc,
                                  mPERIODO As CLS_PERIODO,
                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  mSALDOS As CLS_SALDOS_COLLECTION,
                                  mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                  mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        ' Concept 31 is added and the income and exempt totals rebuilt. Tax is then always taken
        ' from d_51x_REGLAMENTO_86_PTU_, whatever concept 31's Reglamento is, and no taxed-income
        ' total (c_PGR1) is built in this run.
        Try
            With mTRABAJADOR
                ' Same split as the bonus run: workers not calculated go through
                ' c_NO_CALCULADO_INCAPACITADO only.
                If .CalcularNomina Then
                    ' -->[31] PTU
                    p_31_PTU_PAGO_(mTRABAJADOR,
                                   mPERIODO,
                                   mCONCEPTOS)
                    ' -->percepciones
                    c_PERC_PERCEPCIONES_(mTRABAJADOR,
                                         mPERIODO,
                                         mCONCEPTOS)
                    ' The exempt total is rebuilt before the PTU tax step, so the tax step runs
                    ' after the exempt amounts are set.
                    c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR,
                                           mPERIODO,
                                           mCONCEPTOS)
                    ' The single tax routine of this run, taking only worker, period and concepts.
                    d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR,
                                             mPERIODO,
                                             mCONCEPTOS)
                    ' -->[55] DEDUCCIONES
                    ' -->55.1 PENSION_ALIMENTICIA
                    d_55_PENSION_ALIMENTICIA_(mTRABAJADOR,
                                              mPERIODO,
                                              mCONCEPTOS)
                    '-->deducciones
                    c_DEDU_DEDUCCIONES_(mTRABAJADOR,
                                        mPERIODO,
                                        mCONCEPTOS)
                    ' -->[0Z] NOMINA ELECTRONICA
                    c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR,
                                               mPERIODO,
                                               mCONCEPTOS)

                    ' -->PARA LAS consultas del 2%
                    ' -->2% X DESC SOBRE NOMINA
                    c_DOS_POR_CIENTO_SN_(mTRABAJADOR,
                                         mPERIODO,
                                         mCONCEPTOS)
                Else
                    ' Marks the worker as not calculated; no PTU concept is produced for them.
                    c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR,
                                                mPERIODO,
                                                mCONCEPTOS)
                End If
            End With
        Catch ex As Exception
            ' The class and method name in front of the message identify the failing entry point.
            MessageBox.Show("CLS_BELRETRO.ProcesarCalculoPTU : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Like the bonus run but driven by concept 29. The tax routine also depends on the period's
    ''' ISPT table. There is no annual adjustment, advance discount or payroll-tax step, and no Else
    ''' branch for workers not calculated.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(mTRABAJADOR As CLS_TRABAJADORc,
                                              mPERIODO As CLS_PERIODO,
                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              mSALDOS As CLS_SALDOS_COLLECTION,
                                              mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                              mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial

        Try
            With mTRABAJADOR
                If .CalcularNomina Then

                    ' Concept 29 is produced first, so the income, exempt and taxed totals below
                    ' include it.
                    p_29_BONO_(mTRABAJADOR,
                               mPERIODO,
                               mCONCEPTOS)
                    ' -->percepciones
                    c_PERC_PERCEPCIONES_(mTRABAJADOR,
                                         mPERIODO,
                                         mCONCEPTOS)
                    ' -->EXENTOS
                    c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR,
                                           mPERIODO,
                                           mCONCEPTOS)
                    ' -->PERCEPCIONES GRABADAS DE NOMINA
                    c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR,
                                               mPERIODO,
                                               mCONCEPTOS)

                    ' -->[51]  ISPT
                    If mCONCEPTOS.Item("29").Reglamento = 80 Then
                        ' Tabla_Ispt is trimmed before comparing, so " 99 " takes the projection
                        ' branch while "01" goes to d_51_ISPT_SegunTabla. If Tabla_Ispt is
                        ' Nothing, Trim throws and the Catch below shows the error.
                        If (mPERIODO.Tabla_Ispt.Trim = "99") Then
                            ' Same three-way choice as in the bonus run; a value outside 1 to 3
                            ' leaves the period without tax.
                            Select Case gPARAMS02.ISPTProyectaPeriodo
                                Case 1 ' -->calcula ISPT
                                    '-->calcula ISPT normal no proyecta sino toma las gravadas del
                                    '-->periodo que se esta calculando
                                    d_51_ISPT_(mTRABAJADOR,
                                               mPERIODO,
                                               mCONCEPTOS,
                                               mANUALES)
                                Case 2  '-->proyeccion normal
                                    d_51_ISPT_Proyecta(mTRABAJADOR,
                                                       mPERIODO,
                                                       mCONCEPTOS,
                                                       mANUALES)
                                Case 3  '-->proyeccion normal
                                    d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR,
                                                              mPERIODO,
                                                              mCONCEPTOS,
                                                              mANUALES)
                            End Select
                        Else
                            ' Any table code other than "99" uses this routine, which takes no
                            ' annual collection.
                            d_51_ISPT_SegunTabla(mTRABAJADOR,
                                                 mPERIODO,
                                                 mCONCEPTOS)

                        End If
                    ElseIf mCONCEPTOS.Item("29").Reglamento = 86 Then ' -->Reglamento 86
                        ' Reached when concept 29 has Reglamento 86; any Reglamento other than 80
                        ' or 86 skips the tax step entirely.
                        d_51x_REGLAMENTO_86_(mTRABAJADOR,
                                             mPERIODO,
                                             mCONCEPTOS)
                    End If

                    ' -->[55] DEDUCCIONES
                    ' -->55.1 PENSION_ALIMENTICIA
                    d_55_PENSION_ALIMENTICIA_(mTRABAJADOR,
                                              mPERIODO,
                                              mCONCEPTOS)
                    '-->deducciones
                    c_DEDU_DEDUCCIONES_(mTRABAJADOR,
                                        mPERIODO,
                                        mCONCEPTOS)
                    ' -->[0Z] NOMINA ELECTRONICA
                    c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR,
                                               mPERIODO,
                                               mCONCEPTOS)
                End If
            End With

        Catch ex As Exception
            ' Unlike the first three entry points, the message carries only the method name, not
            ' the class name.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub

    Public Sub ProcesarCalculoContingencia(mTRABAJADOR As CLS_TRABAJADORc,
                                                mPERIODO As CLS_PERIODO,
                                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                mSALDOS As CLS_SALDOS_COLLECTION,
                                                mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                                mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try
            With mTRABAJADOR
                If .CalcularNomina Then

                Else

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub

    Public Sub ProcesarCalculoEspecial2(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        mSALDOS As CLS_SALDOS_COLLECTION,
                                        mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            With mTRABAJADOR
                If .CalcularNomina Then

                Else

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub

End Class
