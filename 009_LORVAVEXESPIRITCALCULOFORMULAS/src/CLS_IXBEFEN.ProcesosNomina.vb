' Runs the four per-worker calculations that CLS_IXBEFEN exposes through I_FORMULARIO: regular
' payroll, year-end bonus (aguinaldo), savings fund and PTU. Each one checks
' mTRABAJADOR.CalcularNomina and then calls a fixed sequence of helper steps, passing each step
' the same worker, period and concept collection. Some steps also get saldos, overtime or annual
' concepts. The steps share state only through these objects, so order matters: for example, the
' regular run reads the PERC concept's Total after c_PERC_PERCEPCIONES_ has run. Which tax step
' runs depends on a global setting, the period's tax table or concept 30's Reglamento, depending
' on the run.
#Region "IMPORTACIONES"
Imports CLASES_INVERT
Imports CLASES_NEGOCIO_INVERT
Imports CLS_PROCNASA
Imports CLS_CALCULOS_NOMINA

#End Region
Partial Public Class CLS_IXBEFEN : Implements I_FORMULARIO

#Region "CLS_NOMINA_MEXICO"

    ''' <summary>
    ''' Regular payroll for one worker. Order matters: absence and day counts first, then earnings,
    ''' then totals and the exempt/taxable split, then tax, deductions, provisions and the net. An
    ''' exception stops the remaining steps and is shown in a message box, then rethrown, so the
    ''' caller learns that this worker's calculation did not finish.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        ' The Try covers every step. MessageBox.Show is modal, so in a batch over many workers a
        ' failure stops the run at a dialog before the caller sees the rethrown exception.
        Try

            ' When CalcularNomina is False, no day, earning or deduction step runs for this
            ' worker, and c_NO_CALCULADO_INCAPACITADO is the only call made.
            If mTRABAJADOR.CalcularNomina Then
                ' The day-count steps take only the worker, the period and the concept collection.
                ' None of them sees saldos, overtime or annual concepts, so a new counter that
                ' needs those data cannot simply be added to this block with the same signature.
                c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASJ_DiasFaltaJustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DINCAP_DiasIncapacidadEG(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIAST_DiasIncapacidadRT(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The "N" literal passed here is also passed to p_42_FondoAhorro,
                ' fnAplicaPercepciones, fnAplicaSaldoSyDeducciones and d_51_ISPT_ProyectaSUBSMen,
                ' in both the regular and aguinaldo runs. Keep it consistent across those calls if
                ' another run type is added.
                p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                ' Concept "02" is the only earning gated at this level, by its IsVigente flag.
                ' Every other earning step below is called without any check here.
                If mCONCEPTOS.Item("02").IsVigente Then
                    p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                End If
                ' The lettered p_02 series runs after p_01 and p_02 and, like all earnings, before
                ' c_PERC_PERCEPCIONES_. A new variant placed after the totals would not be counted
                ' in the first PERC total that gates tax and deductions.
                p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02J_DESCANSO_X_VAC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                P_02K_PERMISOS_AL_50(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02L_FaltaJust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_04A_DESPENSA_CONTRATO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                P_05A_DESC_FESTIVO_VAC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' p_10_HORAS_EXTRAS_ is given the overtime collection but not saldos or annual
                ' concepts. p_10A_HorasDobles, right after it, receives all six arguments.
                p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' p_12_ANTICIPO_SUELDO_ runs at the earnings stage, while d_61_ANTICIPO_SUELDO_
                ' runs only inside the PERC > 0 block further down.
                p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                P_12A_BONOS_EJECT_2006(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                P_15A_TRANSPORTE(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                P_16C_CAMAS_EXTRAS(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                P_16D_TURNO_SENCILLO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                P_17A_DESC_FECT_X_VAC_SDO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_17B_FESTIVOTRABAJADOCAPTURADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_19A_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_20B_GRATIF_X_VACACIONES(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_20C_VACACIONSEPTIMODIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' p_21_PRIMA_VACACIONAL_ and p_30_AGUINALDO_ are given the annual concepts but not
                ' saldos or overtime.
                p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_23A_SEGURO_DE_VIDA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_29A_DIF_DE_SALARIO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' The same p_30_AGUINALDO_ call, with the same four arguments, is also the main
                ' earning in ProcesarCalculoAguinaldo, so a change to its signature affects both
                ' runs.
                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_31A_GRATIFICACION_ESPECIAL(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_39_COMPENSACION_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_40A_DESPENSA_C_MONTO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'DESPENSA C/MONTO
                p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_46A_INCAPACIDAD_AL_40(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_46B_INCAPACIDAD_AL_60(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_46C_INC_R_TRABAJO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_46D_INC_MATERNIDAD(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_46E_INC_IMSS_60_N(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_47_REMBOLSO_GAS_MEDI(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_48_INDEM_X_RIESGO_ENFE(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' c_49_PREVISION_SOCIAL_ sits among the earnings rather than with the later c_
                ' totals. It therefore runs before the 49Y, 49Z and 50 series and before the first
                ' PERC total.
                c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_49Y_LIQ_CAJA_AHORRO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_49Z_LIQ_INTERESES_CAJA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' The 50, 50B and 56B adjustments run after every other earning step and before
                ' fnAplicaPercepciones and the first totals.
                p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_50B_AJUSTE_ISPT_INVERTIDO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                'Aplicacion de Percepciones con saldo y formulas (desde nuevas formulas)
                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                ' c_PERC_PERCEPCIONES_ runs here and again after all deductions. This first pass
                ' comes before c_EXEN_EXENTOS_NOMINA_ and c_PGR1_PERCEPCION_GRAVADA_ and yields
                ' the PERC total tested below.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Everything from saldo application through the net and the provisions depends on
                ' this test. With a PERC total of 0, none of it runs and mCONCEPTOS keeps only the
                ' earnings-stage values. With 0.01, all of it runs.
                If mCONCEPTOS.Item("PERC").Total > 0 Then
                    'Aplicacion de saldos contra sueldo y total deducciones
                    fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                    ' The table code is trimmed before the comparison, so " 99 " also selects the
                    ' mode-based tax step. Any other code goes to d_51_ISPT_SegunTabla.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        ' The mode comes from MOD_GLOBAL.gPARAMS02, not from the period or the
                        ' worker, so every worker in a run uses the same tax step. The same Select
                        ' appears in ProcesarCalculoAguinaldo, and both must change together.
                        Select Case MOD_GLOBAL.gPARAMS02.ISPTProyectaPeriodo

                            Case CtesIspt.PorTablasIspt 'ISPT POR TABLAS ACTUAL
                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                            Case CtesIspt.ProyectaIspt 'PROYECTA ISPT A UN MES
                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                            Case CtesIspt.ProyectaIsptSumaSubsiR8613Men 'PROYECTA ISPT SEGUN VIGENCIA
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")

                            Case CtesIspt.ProyectaIsptX30Dias 'PROYECTA ISPT A 30 díaS
                                d_51_ISPT_ProyectaDiasFijos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                            Case CtesIspt.ISPTenPorcentaje '2019-09-03
                                d_51_ISPT_ProporcionInversa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                            ' An unrecognised mode matches no case, so no d_51 variant runs.
                            ' d_51x_REGLAMENTO_86_ and all later deductions are still called.
                            Case Else 'ISPT PROYECTADO POR IMPORTE
                        End Select
                    Else 'PARA DEVOLUCION FONACOT SE CALCULA EN UN PERIODO DIFERENTE Y META EL ISPT ANUAL
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                    ' d_51x_REGLAMENTO_86_ runs after whichever ISPT step was chosen, for every
                    ' worker who passed the PERC test. In the aguinaldo run, by contrast, it
                    ' replaces the Select instead of following it.
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' d_51C through d_51F come after the ISPT step and d_51x, and before IMSS and
                    ' the other deductions.
                    d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    d_51F_AjusteDeImpuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' d_52_Imss and the deductions below it run after every tax step.
                    d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_53A_CUOTA_SIND_EXTRAORD(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    d_53B_C_SINDICAL_ORDINARIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    d_53C_CUOTASINDPRODEFUNCION(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Unlike most six-argument steps, d_54_FONDO_AHORRO_ takes saldos before
                    ' annual concepts. Keep this order when editing the call.
                    d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                    d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_55A_PENSION_ALIMENTICIA2(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' d_57A_FONACOT2 is the only Fonacot step in this run.
                    d_57A_FONACOT2(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_59A_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_65A_Descuento_Tintoreria_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    d_65B_Retroactivo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_65F_ReposicionTarjeta_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    d_67B_DEUDORES_DIVERSOS2(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_69_NotasConsumo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    d_73_CuotaEMME_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' The provisions run after all deductions. c_PERC_PERCEPCIONES_ and
                    ' c_DEDU_DEDUCCIONES_ then run, so the final totals are taken after every
                    ' deduction step rather than from the first pass.
                    c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The regular run calls c_CHEQ_NOMINA_ELECTRONICA2_. The aguinaldo,
                    ' savings-fund and PTU runs call c_CHEQ_NOMINA_ELECTRONICA_.
                    c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' c_DOS_POR_CIENTO_SN_ runs last, after the net step. It is also the final
                    ' step of the aguinaldo and PTU runs but is not called in the savings-fund
                    ' run.
                    c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' The message prefix reads "ProcesarCalculo" without "Nomina", which matters when
            ' matching a dialog to this method.
            MessageBox.Show("CLS_IXBEFEN.ProcesarCalculo : " & ex.Message)
            ' Throw with no argument rethrows the caught exception with its original stack trace.
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Calculates the year-end bonus: the bonus day count, concept 30, the p_890Z adjustment,
    ''' totals and the exempt/taxable split, then saldo application. After that comes a tax step
    ''' chosen by concept 30's Reglamento, a short list of deductions and the final totals. Unlike
    ''' the regular run, there is no PERC &gt; 0 test, so saldo application and deductions run even
    ''' when the bonus total is zero.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try
            If mTRABAJADOR.CalcularNomina Then
                c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'Aplicacion de saldos contra sueldo y total deducciones
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                ' Concept 30's Reglamento picks the tax step. With 80, the same global-mode Select
                ' as the regular run is used. With 86, only d_51x_REGLAMENTO_86_ runs. With any
                ' other value, no tax step runs, but the deductions below still do.
                If mCONCEPTOS.Item("30").Reglamento = 80 Then
                    Select Case MOD_GLOBAL.gPARAMS02.ISPTProyectaPeriodo

                        Case CtesIspt.PorTablasIspt 'ISPT POR TABLAS ACTUAL
                            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                        Case CtesIspt.ProyectaIspt 'PROYECTA ISPT A UN MES
                            d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                        Case CtesIspt.ProyectaIsptSumaSubsiR8613Men  'PROYECTA ISPT SEGUN VIGENCIA
                            d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")

                        Case CtesIspt.ProyectaIsptX30Dias 'PROYECTA ISPT A 30 díaS
                            d_51_ISPT_ProyectaDiasFijos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                        Case CtesIspt.ISPTenPorcentaje 'PROYECTA ISPT EN PORCENTAJE
                            d_51_ISPT_ProporcionInversa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                        ' An empty Case Else means an unrecognised global mode leaves the bonus
                        ' with no tax step, just as in the regular run.
                        Case Else
                    End Select
                ElseIf mCONCEPTOS.Item("30").Reglamento = 86 Then
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' Only the pension, d_67B and d_590Z deductions are called for the bonus. IMSS,
                ' Infonavit, union dues and the other regular-run deductions are not called here.
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_67B_DEUDORES_DIVERSOS2(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The totals are recomputed after d_590Z, so the percepciones and deductions
                ' totals include that adjustment.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_IXBEFEN.ProcesarCalculoAguinaldo : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Calculates the savings fund: interest, the worker and employer fund returns, the p_44Z step,
    ''' then totals and the exempt/taxable split. No tax or deduction step is called. Because the If
    ''' has no Else, a worker with CalcularNomina False gets no call at all, whereas the other three
    ''' runs call c_NO_CALCULADO_INCAPACITADO.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            If mTRABAJADOR.CalcularNomina Then
                p_28_INTERESES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' c_PERC_PERCEPCIONES_ runs a second time with only c_EXEN_EXENTOS_NOMINA_ and
                ' c_PGR1_PERCEPCION_GRAVADA_ between the two calls, and no deduction step.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If
        Catch ex As Exception
            ' When CalcularNomina is False, this handler is the only code that can run, because no
            ' step is called.
            MessageBox.Show("CLS_IXBEFEN.ProcesarCalculoFondoAhorro : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Calculates PTU: the PTU day count, the payment and its compensation, totals and exemptions,
    ''' then d_51x_REGLAMENTO_86_PTU_ as the only tax step, chosen without the global-mode Select.
    ''' Two pension deductions follow. This run calls neither c_PGR1_PERCEPCION_GRAVADA_ nor
    ''' fnAplicaSaldoSyDeducciones.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            If mTRABAJADOR.CalcularNomina Then
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_31A_COMPENSACION_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The tax step follows c_EXEN_EXENTOS_NOMINA_ directly, without the
                ' c_PGR1_PERCEPCION_GRAVADA_ call that the other runs make before their tax steps.
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55A_PENSION_ALIMENTICIA2(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' Here c_PERC_PERCEPCIONES_ is not re-run after the deductions. It runs only once,
                ' before the exemption step, so a percepción changed later is not reflected in
                ' that total.
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' As in the other three runs, the dialog appears before the rethrow, so a batch stops
            ' at it for each failing worker.
            MessageBox.Show("CLS_IXBEFEN.ProcesarCalculoPTU : " & ex.Message)
            Throw
        End Try
    End Sub

#End Region

End Class
