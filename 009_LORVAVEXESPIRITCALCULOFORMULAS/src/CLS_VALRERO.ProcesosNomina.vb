' Runs one worker's payroll calculation for one period as three fixed call sequences, one each for
' the regular payroll run, the year-end bonus run and the savings-fund payout run, each
' implementing a member of I_FORMULARIO on the partial class CLS_VALRERO. Each sequence hands the
' same worker, period and concept collection to a long chain of per-concept routines, so call
' order decides which results a routine can find in mCONCEPTOS when it runs. The regular run
' counts day categories first, then computes earnings, totals them, picks an income-tax routine
' from period and global settings, and applies deductions only when total earnings are positive.
' It then always finishes with provisions and final totals. Every sequence is skipped when the
' worker's CalcularNomina flag is off, and any exception is shown to the user and rethrown.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms
Imports LORVAVEX.ZALBENO.CALCULO.VARIABLES
Imports LORVAVEX.ZALBENO.CONCEPTOS_DE_NOMINA

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS

    Partial Public Class CLS_VALRERO
        Implements I_FORMULARIO

        ''' <summary>
        ''' Regular payroll pass: day-count routines (c_ prefix) run before the earnings routines
        ''' (p_ prefix), earnings are totalled before the tax step, and deductions (d_ prefix) come
        ''' after tax. Moving a call across these groups can leave a routine working with a concept
        ''' that has not yet been produced for this worker in this pass.
        ''' </summary>
        Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
            Try

                ' When CalcularNomina is False nothing below runs, and the worker only passes
                ' through c_NO_CALCULADO_INCAPACITADO in the Else branch, so no earnings, tax or
                ' deduction is computed for them here.
                If mTRABAJADOR.CalcularNomina Then
                    ' Day counts for absences, leaves, disabilities and vacations come first, each
                    ' taking only the worker, the period and the concept collection; the
                    ' worked-days and payroll-days counts further down are placed after all of
                    ' them.
                    c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    c_DIASU_DiasPermisoSinGoceApoyo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DIASZ_DiasPermisoConGoceContingencia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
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

                    ' DVIG and DNOM run after every absence, leave and vacation count above, and
                    ' before any earnings routine that takes the full set of collections.
                    c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Trim only removes surrounding spaces; under the default binary comparison
                    ' the match is exact and case-sensitive, so a category of "SEMANAL " reaches
                    ' c_SEPD_SeptimoDia while "Semanal" does not. Periods of any other category
                    ' skip this count entirely.
                    If (mPERIODO.Categoria.Trim = "SEMANAL") Then
                        c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    ' The literal "N" is passed as a fixed extra argument; the same literal is
                    ' also given here to p_42_FondoAhorro, fnAplicaPercepciones,
                    ' d_51_ISPT_ProyectaSUBSMen and fnAplicaSaldoSyDeducciones.
                    p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    ' Concept 02 is the only earnings concept gated at this level: p_02_SeptimoDia
                    ' runs only when its entry in this period's collection is IsVigente, while the
                    ' other earnings routines here are called without any check.
                    If (mCONCEPTOS("02").IsVigente) Then
                        p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    End If

                    ' The 02-series routines that follow run after base salary and seventh day, in
                    ' exactly this order, each with the full set of collections.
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


                    p_02U_PermisoSinGoceApoyo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02Z_PermisoConGoceContingencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02M_DiasPagadosMas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_04A_DESPENSA_CONTRATO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    P_05A_DESC_FESTIVO_VAC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    P_05B_DEVOLUCION_DIAS(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_06_IncentivoProductividad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    p_07_PremioEficiencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_07B_PremioEficienciaSumSet(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_09_HorasNoTrabajadas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' p_10_HORAS_EXTRAS_ receives the overtime collection but not the annual or
                    ' balance collections; the 10A, 10B and 11A routines after it take all six
                    ' arguments.
                    p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                    p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_10B_HorasDoblesCapturadas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_11A_HorasTriplesCapturadas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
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

                    p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_20B_GRATIF_X_VACACIONES(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_20C_VACACIONSEPTIMODIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_23A_SEGURO_DE_VIDA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_26_RembolsoResponsabilidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_29A_DIF_DE_SALARIO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_31A_GRATIFICACION_ESPECIAL(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_35_PROPINAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_40A_DESPENSA_C_MONTO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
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

                    p_49Y_LIQ_CAJA_AHORRO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    p_49Z_LIQ_INTERESES_CAJA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_50B_AJUSTE_ISPT_INVERTIDO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    d_57A_FONACOT2(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' c_49_PREVISION_SOCIAL_ runs after every earnings routine and before totals
                    ' are taken, so anything it sets is included in the first PERC, EXEN and PGR1
                    ' figures below.
                    c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' First totals of the run: fnAplicaPercepciones, then the total earnings,
                    ' exempt and taxable figures, computed before any income-tax routine so the
                    ' tax branch below runs after them.
                    fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    ' Cálculo ISPT
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        ' A period using tax table "99" hands the choice of method to the global
                        ' setting gPARAMS02.ISPTProyectaPeriodo. Values 1 to 5 each call exactly
                        ' one routine; any other value, for example 0 or 6, matches no Case, so no
                        ' income-tax routine runs for this worker and no error is raised.
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1 ' BASADO EN SUELDOS Y SALARIOS CTOS DE NOM EXISTENTES
                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2 ' PROYECTA MENSUALIZADO
                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3 ' PROYECTA MENSUALIZADO
                                ' Option 3 is the only tax method called with an extra argument,
                                ' the same fixed "N" literal used elsewhere in this run.
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                            Case 4 ' PROYECTA  dias fijos 7 15 30
                                d_51_ISPT_ProyectaDiasFijos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 5 ' PROYECTA PROPORCION INVERSA
                                d_51_ISPT_ProporcionInversa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                        End Select
                    Else
                        ' Any table code other than "99" after trimming, including an empty one,
                        ' goes to d_51_ISPT_SegunTabla, and the global setting is not consulted.
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    End If
                    ' Cálculo ISPT
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' d_51x_REGLAMENTO_86_ just above is called on every regular run whichever tax
                    ' branch was taken, unlike the bonus run where it runs only for Reglamento 86.
                    ' The three adjustments here follow it in a fixed order, and
                    ' d_51C_AJUSTE_CREDITO_ is the only one given the balance collection without
                    ' the annual one.
                    d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' The whole deduction block depends on the PERC total as it stands after the
                    ' first totals and the tax steps: a total of 0 or -15.00 skips every
                    ' deduction, including IMSS, union dues and Infonavit, while 0.01 runs them
                    ' all. The provisions and final totals after the block run in both cases.
                    If mCONCEPTOS("PERC").Total > 0 Then
                        ' PRIMER CORTE
                        fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")


                        ' Inside the block the balance and deduction application (called with True
                        ' and "N") runs first, and the named deduction routines then follow in
                        ' this fixed order on the same collection.
                        d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_53A_CUOTA_SIND_EXTRAORD(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_53B_C_SINDICAL_ORDINARIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        d_53C_CUOTASINDPRODEFUNCION(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' Argument order differs here: this routine takes the balance collection
                        ' before the annual one, the reverse of the six-argument routines, so any
                        ' change must follow this routine's own parameter list.
                        d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                        d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_55A_PENSION_ALIMENTICIA2(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                        d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                        d_58C_CUOTA_POR_PORCENTAJE_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                        d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_60_UNIFORME_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_65A_Descuento_Tintoreria_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                        d_65B_Retroactivo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        d_67B_DEUDORES_DIVERSOS2(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_69_NotasConsumo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_73_CuotaEMME_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    End If ' Fin comparacion de percepciones>0

                    ' Provisions for IMSS, Infonavit, bonus, vacations, SAR and vacation premium
                    ' run whether or not deductions were applied, after the earnings and tax
                    ' steps.
                    c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Earnings are totalled a second time so the final figures reflect whatever
                    ' the tax and deduction steps changed after the first total, then deductions
                    ' are totalled and net pay is produced; this run uses
                    ' c_CHEQ_NOMINA_ELECTRONICA2_, whereas the bonus and fund runs use
                    ' c_CHEQ_NOMINA_ELECTRONICA_.
                    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Else
                    ' Workers not flagged for calculation still pass through this routine, so
                    ' their concepts are set by it instead of by the sequence above.
                    c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
            Catch ex As Exception
                ' Any exception stops the run at the failing routine, is shown to the user and
                ' rethrown. Concepts set before the failure keep their values, later ones are
                ' not computed, and the caller receives the error.
                MessageBox.Show("CLS_VALRERO.ProcesarCalculo : " & ex.Message)
                ' A bare Throw rethrows the same exception object with its original stack trace,
                ' so the caller sees where inside the chain the failure occurred.
                Throw
            End Try
        End Sub


        ''' <summary>
        ''' Bonus pass: counts bonus days, computes the bonus and an adjustment concept, totals
        ''' earnings, applies tax by the bonus concept's rule, takes a short list of deductions and
        ''' produces net pay. Unlike the regular run, there is no positive-earnings gate before its
        ''' deductions.
        ''' </summary>
        Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo

            Try
                If mTRABAJADOR.CalcularNomina Then
                    c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' The tax method depends on concept 30's Reglamento rather than on the
                    ' period's tax table: 80 uses the same five-way global switch as the regular
                    ' run, 86 calls only d_51x_REGLAMENTO_86_, and any other value, for example 0,
                    ' computes no income tax in this run.
                    If mCONCEPTOS("30").Reglamento = 80 Then
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1 ' BASADO EN SUELDOS Y SALARIOS CTOS DE NOM EXISTENTES
                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2 ' PROYECTA MENSUALIZADO
                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3 ' PROYECTA MENSUALIZADO
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                            Case 4 ' PROYECTA  DIAS FIJOS 7 15 30
                                d_51_ISPT_ProyectaDiasFijos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 5 ' PROYECTA PROPORCION INVERSA
                                d_51_ISPT_ProporcionInversa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        End Select
                    ElseIf mCONCEPTOS("30").Reglamento = 86 Then
                        d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    ' These deductions run unconditionally once the worker is flagged, even when
                    ' the bonus total is zero, and d_590Z_AJUSTE_ comes after them before the
                    ' final totals.
                    d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    d_63A_PRESTAMO_PERSONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Net pay here uses c_CHEQ_NOMINA_ELECTRONICA_, not the ELECTRONICA2 variant
                    ' of the regular run, and the run ends with c_DOS_POR_CIENTO_SN_ like the
                    ' regular one.
                    c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Else
                    c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
            Catch ex As Exception
                MessageBox.Show("CLS_VALRERO.ProcesarCalculoAguinaldo : " & ex.Message)
                Throw
            End Try

        End Sub

        ''' <summary>
        ''' Savings-fund payout pass: interest and the worker and company fund returns are computed,
        ''' followed by the settlement concept 44Z, and then totals and net pay; no tax or named
        ''' deduction routine is called here.
        ''' </summary>
        Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
            Try
                ' This run has no Else branch, so a worker with CalcularNomina False is left
                ' untouched and does not even pass through c_NO_CALCULADO_INCAPACITADO.
                If mTRABAJADOR.CalcularNomina Then
                    p_28_INTERESES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' SACAR TOTALES ANTES DE LAS DEDUCCIONES

                    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Exempt and taxable totals are produced here, but no tax routine follows in
                    ' this pass to use them.
                    c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' PERC is recomputed right after the exempt and taxable totals with nothing in
                    ' between that changes earnings, and since no deduction routine ran in this
                    ' pass, c_DEDU_DEDUCCIONES_ totals only what the collection already holds;
                    ' this run ends without c_DOS_POR_CIENTO_SN_.
                    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End If
            Catch ex As Exception
                ' As in the other two runs, the failure is shown with the method name as prefix
                ' and rethrown unchanged, leaving any concepts already computed in this pass as
                ' they were.
                MessageBox.Show("CLS_VALRERO.ProcesarCalculoFondoAhorro : " & ex.Message)
                Throw
            End Try

        End Sub

    End Class

End Namespace
