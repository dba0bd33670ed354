' Runs payroll calculations for one worker and one period. Each public procedure implements one
' calculation member of I_FORMULARIO by calling concept routines in a fixed order. The same
' worker, period and concept collection go to every step, and the collection is read back between
' steps (the PERC total), so later steps can depend on what earlier ones stored and the order
' matters. Every procedure except ProcesarCalculoEspecial2 finishes with c_DEDU_DEDUCCIONES_
' followed by c_CHEQ_NOMINA_ELECTRONICA2_. Errors are reported in a message box, and only
' ProcesarCalculoNomina rethrows them.
Imports LORVAVEX.ESPIRIT.CONCEPTOS
Imports LORVAVEX.ESPIRIT.PERIODOS
Imports LORVAVEX.ESPIRIT.TRABAJADOR
Imports LORVAVEX.BaseDeDatos.BDNASA
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL.BDGeneral
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.NORBERIA
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms

Partial Public Class CLS_GARDAZO

    Implements I_FORMULARIO

    ''' <summary>
    ''' Runs the longest sequence in this class: day counters, then perception concepts, then
    ''' perception totals. If the perception total is positive, it continues with saldos, tax,
    ''' deductions and provisions, and it always finishes with the closing totals. A worker who
    ''' fails the entry check gets only c_NO_CALCULADO_INCAPACITADO.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(mTRABAJADOR As CLS_TRABAJADORc,
                                     mPERIODO As CLS_PERIODO,
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                     mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        ' Any exception stops the remaining steps, is shown in a message box and is rethrown.
        ' The caller is told that the concepts filled before the failure are incomplete.
        Try
            'DIAS
            If mTRABAJADOR.CalcularNomina = True Or mTRABAJADOR.DiasIncapacidad >= mTRABAJADOR.DiasTrabajados Then

                ' The day-counter routines all run before any p_ routine, so perception steps that
                ' need day counts find them already set.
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
                c_DSOL_DiasSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'PERCEPCIONES
                p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, "N")
                p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_03_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_06_Faltas(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_06A_PermisoSinGoce(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_06B_PermisoConGoce(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_06C_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_07_IncapacidadGeneral(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_07B_IncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_07C_IncapacidadRiesgo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_10_HorasExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                p_13_TurnosDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_20_Vacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_22_AyudaTransporte(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_23_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_24_AyudaRenta(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_26_Inscentivo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_35_Compensaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_35A_CompensacionesAnterior(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_46_Percepcion(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_47_Subsidio_Incapacidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Placed after every individual perception and before fnAplicaPercepciones and the
                ' totals, so it sees all perceptions filled above.
                p_PSGR_PrevisionSocialGravable(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''AplicaSaldos
                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                ' The PERC, exempt and taxable totals are taken here, before the positive-total
                ' check on the PERC concept reads mCONCEPTOS("PERC").Total.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Runs whether or not the PERC total is positive. When it is positive, the same
                ' routine is reached again after the other deductions.
                d_60A_SEG_VIDA_CROC_EMP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' A zero or negative perception total skips saldos, tax, every deduction and every
                ' provision below. The closing totals after End If still run, so the worker still
                ' gets totals and a cheque concept.
                If mCONCEPTOS("PERC").Total > 0 Then
                    fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                    ' Tabla_Ispt is trimmed before the comparison, so padding such as "99 " still
                    ' selects the projection branch. Any other code uses d_51_ISPT_SegunTabla.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        ' ISPTProyectaPeriodo chooses among three tax routines. There is no Case
                        ' Else, so any other value leaves the tax concept uncalculated while the
                        ' deductions below still run.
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
                    ' These two routines run after whichever tax routine was chosen, in both the
                    ' "99" branch and the table branch.
                    d_51B_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_51C_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_53_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_53A_ComplementoValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                    d_54B_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                    d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_56B_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_60_SEG_VIDA_CROC_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_60A_SEG_VIDA_CROC_EMP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_68_ANTICIPO_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    ' Provisions are computed only for workers with a positive perception total,
                    ' after all deductions of this branch.
                    c_PIMSP_ProvisionImss(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PINFP_ProvisionInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_AGUI_ProvisionAguinaldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PVAC_ProvisionVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_SAR_ProvisionSAR(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PROPV_ProvisionPrimaVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End If
                ' PERC is totalled a second time, after the deduction branch. This way, concepts
                ' filled since the first totalling are counted before DEDU and the cheque step.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception

            MessageBox.Show("CLS_GARDAZO.ProcesarCalculo : " & ex.Message)
            ' A bare Throw keeps the original stack trace, which Throw ex would reset.
            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Uses only the CalcularNomina flag, without the incapacity condition of
    ''' ProcesarCalculoNomina. It has no tax branch and no positive-total check. Saldos and
    ''' deductions are applied unconditionally after the PERC, exempt and taxable totals.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                               mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try

            If mTRABAJADOR.CalcularNomina = True Then

                ''Calculo DIAS aguinaldo
                c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ''Calculo  dias aguinaldo gravado
                p_30_Aguinaldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Takes the same True and "N" arguments as the call in ProcesarCalculoNomina.
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                d_51B_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_68_ANTICIPO_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception

            ' The exception is not rethrown, so the caller continues with whatever concepts were
            ' filled before the failure. The same holds for every procedure below.
            MessageBox.Show("CLS_GARDAZO.ProcesarCalculoAguinaldo : " & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Runs the two fund-liquidation perceptions and then four deductions. Unlike the other
    ''' procedures, it calls neither fnAplicaSaldoSyDeducciones nor c_DOS_POR_CIENTO_SN_.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                          mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro

        Try

            If mTRABAJADOR.CalcularNomina = True Then
                ''Calculo 
                p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' These four deductions get the saldos, overtime and annual collections, so they
                ' run after both liquidation perceptions are in mCONCEPTOS.
                d_54D_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                d_54E_ANTICIPO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65B_AnticipoNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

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

            MessageBox.Show("CLS_GARDAZO.ProcesarCalculoFondoAhorro : " & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Computes the day concept before p_31_PTU_PAGO_, then the exempt total, d_51B_REGLAMENTO_86_
    ''' and the PERC total. Unlike the other procedures, it never calls c_PGR1_PERCEPCION_GRAVADA_.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(mTRABAJADOR As CLS_TRABAJADORc,
                                  mPERIODO As CLS_PERIODO,
                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                  mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try

            If mTRABAJADOR.CalcularNomina = True Then

                ''CalculoDIAS de PTU
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The exempt total runs before PERC here, the reverse of the order in the other
                ' procedures.
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51B_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception

            MessageBox.Show("ProcesarCalculoPTU : " & ex.Message)


        End Try

    End Sub

    ''' <summary>
    ''' Has no Else branch. When CalcularNomina is False nothing is written to mCONCEPTOS, not even
    ''' c_NO_CALCULADO_INCAPACITADO. The same holds for ProcesarCalculoContingencia.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(mTRABAJADOR As CLS_TRABAJADORc,
                                              mPERIODO As CLS_PERIODO,
                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              mSALDOS As CLS_SALDOS_COLLECTION,
                                              ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                              mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina = True Then

                p_35_Compensaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51B_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception

            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Uses a separate day-counter and salary routine with the same "N" argument as
    ''' ProcesarCalculoNomina. The tax is chosen exactly as in ProcesarCalculoNomina, but without
    ''' the positive-perception check, so tax runs even when PERC is zero.
    ''' </summary>
    Public Sub ProcesarCalculoContingencia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try
            If mTRABAJADOR.CalcularNomina = True Then
                ''DIAS
                c_DVIG_DiasTrabajadosContingencia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_01C_Sueldo_Contingencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, "N")
                p_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                ' The taxable total runs before PERC here. The other procedures total PERC first.
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Same selection as in ProcesarCalculoNomina: "99" after trimming picks by
                ' ISPTProyectaPeriodo, and a value other than 1, 2 or 3 computes no tax.
                If mPERIODO.Tabla_Ispt.Trim = "99" Then
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1
                            d_51_Ispt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2
                            d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3
                            d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N") 'SoloProyectaISPTMen
                    End Select
                Else
                    d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                ''CALCULO DE VALES
                d_53_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception

            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)

        End Try
    End Sub
    Public Sub ProcesarCalculoEspecial2(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try

            If mTRABAJADOR.CalcularNomina = True Then

            End If
        Catch ex As Exception

            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)

        End Try
    End Sub

End Class
