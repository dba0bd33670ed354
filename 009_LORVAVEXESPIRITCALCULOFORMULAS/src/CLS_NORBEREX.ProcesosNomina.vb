' Implements the I_FORMULARIO process entry points of CLS_NORBEREX, one Sub per kind of
' calculation run for a single worker and period. Each Sub receives the worker, the period and the
' same set of collections: mCONCEPTOS (the working concepts), mSALDOS, mHORAsEXTRAS and mANUALES.
' It then calls a fixed sequence of concept routines, all sharing the same mCONCEPTOS collection,
' so where a call sits in the sequence decides what the collection holds when it runs. Every
' non-empty sequence calls c_DEDU_DEDUCCIONES_ and c_CHEQ_NOMINA_ELECTRONICA2_ near its end.
' Exceptions are shown in a MessageBox and are not passed to the caller.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.JavaScriptEvaluator

Partial Public Class CLS_NORBEREX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Regular payroll run. The order is: day-count c_D... calls, then the p_ percepción calls,
    ''' fnAplicaPercepciones, and the PERC, EXEN and PGR1 totals. Deductions follow only when PERC
    ''' is positive. Provisions and the closing totals run in every case that passes the gate.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try
            ' Or does not short-circuit, so both sides are read. Example: with CalcularNomina
            ' False, DiasIncapacidad 7 and DiasTrabajados 7, the full calculation still runs. With
            ' 3 and 7, it goes to c_NO_CALCULADO_INCAPACITADO instead. The other process Subs test
            ' only CalcularNomina.
            If mTRABAJADOR.CalcularNomina = True Or mTRABAJADOR.DiasIncapacidad >= mTRABAJADOR.DiasTrabajados Then


                ' The c_D... day routines come first in the sequence. Moving a p_ call above them
                ' changes what mCONCEPTOS holds when that call runs.
                c_DVAC_DiasVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DPEND_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DAUS_DiasAusentismo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIPE_DiasPermisoSinGoce(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DICG_DiasPermisoConGoce(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DDESC_DiasDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DINC_DiasIncapacidadGeneral(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIMA_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIRT_DiasIncapacidadRiesgo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' This Sub passes the literal "N" to p_01_Sueldo, p_21_PRIMA_VACACIONAL_,
                ' fnAplicaPercepciones, fnAplicaSaldoSyDeducciones and d_51_ISPT_ProyectaSUBSMen.
                ' Keep that argument consistent if any of these calls is added or moved.
                p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, "N")
                p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' p_02P, p_44, p_44A and d_51D take the extra collections in the order mANUALES,
                ' mSALDOS, mHORAsEXTRAS. Several d_ routines further down take mSALDOS before
                ' mANUALES.
                p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_03_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_06_Faltas(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_06A_PermisoSinGoce(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_06B_PermisoConGoce(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_07_IncapacidadGeneral(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_07B_IncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_07C_IncapacidadRiesgo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_10_HorasExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                p_13_TurnosDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_20_Vacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                p_22_AyudaTransporte(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_23_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_24_AyudaRenta(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_26_Inscentivo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_27_Bono(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_28_BonoFidelidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_29_GratificacionUA(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_30A_Aguinaldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_35_Compensaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_35A_CompensacionesAnterior(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_42B_FONDO_AHORRO_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The same two liquidation calls, with identical arguments, form the core of
                ' ProcesarCalculoFondoAhorro.
                p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_45A_DESPENSA_EFECTIVO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_46A_Becas_Capacitacion(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_46Z_Becas_Educacionales(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_PSGR_PrevisionSocialGravable(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' c_49_PREVISION_SOCIAL_ is placed after every p_ call and before
                ' fnAplicaPercepciones, so it runs after all individual percepciones have been
                ' processed.
                c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' fnAplicaPercepciones runs once all concept routines above have finished, and
                ' before any total is computed.
                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                ' This first c_PERC_PERCEPCIONES_ call must come before the PERC Total check
                ' below. Otherwise that check reads whatever PERC held before this run's
                ' percepciones.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The whole deduction block, ISPT included, is skipped when PERC Total is zero or
                ' negative. The provision calls after End If still run.
                If mCONCEPTOS("PERC").Total > 0 Then

                    ' fnAplicaSaldoSyDeducciones is the first step of the block, called with True
                    ' and "N", ahead of every ISPT and d_ routine.
                    fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")
                    ' Trim lets a padded code such as " 99 " match. Any other Tabla_Ispt value
                    ' goes to d_51_ISPT_SegunTabla.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        ' There is no Case Else. If ISPTProyectaPeriodo is 0, 4 or any value
                        ' outside 1 to 3, no ISPT routine runs in this branch, and execution
                        ' continues with d_51B.
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                d_51_Ispt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select
                    Else
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    End If
                    ' These routines run after whichever ISPT path was taken, whether or not the
                    ' table was "99".
                    d_51B_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_51C_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_51D_AjusteAnualIsptNOM(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    d_53_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_53A_DescuentoDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                    d_54B_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                    d_54D_PRESTAMO_FONDO_A_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_56B_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    d_57_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The sequence does not follow concept numbering: d_55 runs after d_59, and
                    ' d_54 runs after d_53A.
                    d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_60_SEG_VIDA_CROC_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_64_CAJA_DE_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                    d_67A_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If


                ' The provision routines sit outside the PERC check, so they run even for a worker
                ' whose PERC Total is zero.
                c_PIMSP_ProvisionImss(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PINFP_ProvisionInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_BAPS_ProvisionBAPS(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_AGUI_ProvisionAguinaldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PVAC_ProvisionVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_SAR_ProvisionSAR(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PROPV_ProvisionPrimaVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PIMTP_Prov_Imss_Trab_Pat(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                c_PIMTPC_Prov_Imss_Trab_Pat_cyv(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                ' PERC is recomputed a second time, after deductions and provisions, so the
                ' closing steps see the collection as those steps left it.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' d_REDO_REDONDEO_ runs after c_CHEQ_NOMINA_ELECTRONICA2_, and
                ' c_DOS_POR_CIENTO_SN_ is the last step of the run.
                d_REDO_REDONDEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                ' This path is reached only when CalcularNomina is False and DiasIncapacidad is
                ' below DiasTrabajados.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' Nothing is rethrown. The caller sees a normal return, and this method does not undo
            ' changes made to mCONCEPTOS by the steps that ran before the failure.
            MessageBox.Show("CLS_NORBEREX.ProcesarCalculo : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Aguinaldo run. It is gated on CalcularNomina alone, with no incapacity alternative. It calls
    ''' no ISPT routine from the d_51 family other than d_51B_REGLAMENTO_86_.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try
            If mTRABAJADOR.CalcularNomina = True Then
                c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_29_GratificacionUA(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_30_Aguinaldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' As in the regular run, PERC is computed before EXEN and PGR1, then again at the
                ' end after the deduction and adjustment calls.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51B_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_67A_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' d_70_LiqPrestamoFA_ and the 890Z/590Z adjustment pair appear only in this run
                ' among the Subs here.
                d_70_LiqPrestamoFA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_NORBEREX.ProcesarCalculoAguinaldo : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Savings-fund liquidation run. It uses only p_44 and p_44A plus the totals, and it skips
    ''' c_DOS_POR_CIENTO_SN_, which the other populated runs call.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            If mTRABAJADOR.CalcularNomina = True Then
                p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' PERC is computed twice with nothing between the EXEN/PGR1 calls and the second
                ' call except those two steps.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_NORBEREX.ProcesarCalculoFondoAhorro : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' PTU run. Unlike the aguinaldo and savings-fund runs, it calls c_EXEN and c_PGR1 without
    ''' computing PERC first. PERC is computed only after the deductions.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            If mTRABAJADOR.CalcularNomina = True Then
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31A_COMPENSACION_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' d_51x_REGLAMENTO_86_PTU_ takes the place of the d_51 ISPT routines here and in
                ' ProcesarCalculoPeriodoEspecial.
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_67A_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' d_69_ANTICIPO_PTU_ is the last deduction step before the closing totals.
                d_69_ANTICIPO_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPTU : " + ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Special-period run. It has no Else branch, so when CalcularNomina is False,
    ''' c_NO_CALCULADO_INCAPACITADO is not called and mCONCEPTOS is left unchanged.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina = True Then
                p_28_BonoFidelidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_36_BonoDesempeño(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Here c_DOS_POR_CIENTO_SN_ runs before c_DEDU_DEDUCCIONES_ and
                ' c_CHEQ_NOMINA_ELECTRONICA2_. In the regular, aguinaldo and PTU runs it comes
                ' after them.
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " + ex.Message)
        End Try
    End Sub

    Public Sub ProcesarCalculoContingencia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try
            If mTRABAJADOR.CalcularNomina = True Then

            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " + ex.Message)
        End Try
    End Sub

    Public Sub ProcesarCalculoEspecial2(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            If mTRABAJADOR.CalcularNomina = True Then

            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " + ex.Message)
        End Try
    End Sub

End Class
