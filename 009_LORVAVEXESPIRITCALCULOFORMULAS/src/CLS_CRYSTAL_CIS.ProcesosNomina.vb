' Runs one worker's regular payroll and year-end bonus calculations by calling per-concept
' routines in a fixed order, all sharing the same concept collection keyed by concept code. Day
' counters run first, then earnings, then the earnings, exempt and taxable totals, then
' deductions, and last the totals and net pay. Which blocks run depends on the worker's
' CalcularNomina flag, the first letter of the global operating mode in gPARAMS02, and the
' period's category, payroll type and tax table. Both entry points handle errors the same way:
' they show the message and rethrow it to the caller.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports MINETRA.CoreLOGIC
Imports MINETRA.CORE
Imports MINETRA.CoreLOGIC.FN_GENERALES
Imports LORVAVEX.ESPIRIT.CALCULO.FN_GENERALES
Imports LORVAVEX.ESPIRIT.CONEXION_BASE

Imports LORVAVEX.ESPIRIT
Imports MINETRA.CoreConexion.CLS_BASE_DE_DATOS
Imports LORVAVEX.ESPIRIT.MOD_NOMINAS.CLS_MOV_NOMINA_ESTATUS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL.FN_INFONAVIT
Imports MINETRA.CoreLOGIC.TABLAS
Imports LORVAVEX.ESPIRIT.CALCULO.FN_PERCEPCIONES
Imports LORVAVEX.ESPIRIT.CALCULO.FN_DEDUCCIONES
Imports LORVAVEX.ESPIRIT.MOD_NOMINAS.CLS_PROVISIONES
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_CIS
    Implements I_FORMULARIO


    ''' <summary>
    ''' Interface entry for a regular period. Order matters here: the checks below read concept
    ''' totals such as PERC, DNOM and DVIG from mCONCEPTOS, and those checks sit after the routines
    ''' whose names match those keys. Moving a routine past a check that reads its concept changes
    ''' the outcome.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                 ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try

            ' When CalcularNomina is False, none of the calculation below runs. Only
            ' c_NO_CALCULADO_INCAPACITADO is called, in the Else branch.
            If mTRABAJADOR.CalcularNomina Then


                ' The absence and permit day counters run for every calculated worker, before the
                ' operating-mode test, so they run in mode "C" too. They come before any earning
                ' or deduction. The gate before deductions reads DNOM, DVIG and DVAC, whose names
                ' match the counters below.
                Call c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DINCAP_DiasIncapacidadEG(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIAST_DiasIncapacidadRT(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Rest, vacation, worked and payroll-day counters follow the absence counters. The
                ' last two match the DVIG and DNOM keys tested at the deduction gate.
                Call c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Runs only for a "SEMANAL" period whose TipoNomina text is not "6". The same test
                ' guards p_02_SeptimoDia further down, and the opposite TipoNomina test guards the
                ' proportional vacation and bonus pair. Both sides of And are always evaluated, so
                ' Categoria and TipoNomina must be non-null here.
                If mPERIODO.Categoria.Trim() = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim() <> "6" Then Call c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                ' Only the first character of Modo_Operacion is compared. "A" runs the full wage
                ' block and "C" runs the fee block below. These are two separate Ifs, so a mode
                ' starting with any other letter runs neither and goes straight to the final
                ' totals.
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then

                    ' Every routine in this file that takes a trailing string flag receives "N":
                    ' p_01_Sueldo, p_05, p_42, fnAplicaPercepciones, fnAplicaSaldoSyDeducciones,
                    ' d_51_ISPT_ProyectaSUBSMen and d_52_Imss.
                    Call p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    Call p_01A_Honorarios(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_01B_HonorariosAsimilables(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' Seventh-day earning, under the same condition as its day counter above. For
                    ' a weekly period, either this runs or the TipoNomina "6" pair below runs,
                    ' never both.
                    If mPERIODO.Categoria.Trim() = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim() <> "6" Then Call p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    Call p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    Call p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' The overtime routines on this line and on p_10C receive the overtime
                    ' collection but not the annual or balance collections.
                    Call p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                    Call p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                    Call p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_13A_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' For a weekly period with TipoNomina "6", proportional vacation and
                    ' in-payroll year-end bonus are paid instead of the seventh day. Non-weekly
                    ' periods run neither pair.
                    If mPERIODO.Categoria.Trim() = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim() = "6" Then
                        Call p_20A_VacacionesProporcionNom(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call p_30_AGUINALDONOM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    End If

                    ' Vacation and vacation premium run for every "A" worker, whatever the period
                    ' category.
                    Call p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Call p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_40B_PREMIO_PUNTUALIDAD_A_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_41A_PREMIO_ASISTENCIA_A_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_41C_PREMIO_ASISTENCIA_CC_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    Call p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_45A_ComplementoVales(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' fnAplicaPercepciones runs after every individual earning routine and before
                    ' the totals, so anything it adds is counted in PERC.
                    Call fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    ' First pass of the totals. PERC, exempt and taxable amounts are computed here
                    ' so the gate and the tax routines that follow see the earnings so far. PERC
                    ' is computed again after deductions.
                    Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' This voucher deduction sits outside the gate below, so it runs even when all
                    ' other deductions are skipped.
                    Call d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Deductions run only when PERC is nonzero and at least one of DNOM, DVIG,
                    ' DPEND or DVAC is nonzero. Example: PERC 1500 with DNOM 0, DVIG 0, DPEND 0
                    ' and DVAC 2 passes. PERC 0 skips every tax and deduction. A negative PERC
                    ' also passes, since the test is <> 0. Because And/Or do not short-circuit,
                    ' all five keys are looked up on every pass.
                    If mCONCEPTOS("PERC").Total <> 0 And (mCONCEPTOS("DNOM").Total <> 0 Or mCONCEPTOS("DVIG").Total <> 0 _
                                                Or mCONCEPTOS("DPEND").Total <> 0 Or mCONCEPTOS("DVAC").Total <> 0) Then

                        ' Balances and scheduled deductions are applied before income tax, with
                        ' the flag True.
                        Call fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                        ' Tax table "99" chooses the method from ISPTProyectaPeriodo. Select Case
                        ' has no Case Else, so any value other than 1, 2 or 3 leaves the base
                        ' income tax uncalculated for this period. Any other table uses the
                        ' table-based routine.
                        If mPERIODO.Tabla_Ispt.Trim = "99" Then

                            Select Case gPARAMS02.ISPTProyectaPeriodo
                                Case 1 ' anterior
                                    Call d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 2 ' proyectando
                                    Call d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 3 ' subsidio por empleo mensual proyectando
                                    Call d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                            End Select

                        Else
                            'SEGUN TABLA DE ISPT
                            Call d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        End If

                        ' Tax adjustments (special articles, severance, annual and subsidy
                        ' corrections) run after the base tax, so they can work from its result.
                        Call d_51B_ISR_RLISR_ART_148142_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_51C_ISR_INDEM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' The credit adjustment is the only tax step here that receives the
                        ' balance collection.
                        Call d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                        'ajuste anual del ispt
                        Call d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        'complemento subsidio al empleo
                        Call d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        ' Social security deductions follow all income tax steps.
                        Call d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                        Call d_52A_IMSS_CESENTIA_VEJEZ_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_52D_DEVOLUCION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        ' The remaining union, insurance, loan and discount deductions run in this
                        ' fixed order inside the gate. None of them runs when the gate fails.
                        Call d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_53B_CUOTA_SINDICAL_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_53C_SEGURO_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_53D_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                        Call d_54D_ANTICIPO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_56B_REEMBOLSO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Call d_58A_SEGURO_VIDA_CROC_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Call d_58B_OTROS_DESCUENTOS_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Call d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_60A_SEGURO_VIDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_65A_GASTOS_FUNERALES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                        Call d_65B_ANTICIPO_CAJA_CHICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_65F_ReposicionTarjeta_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Call d_67_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_68_RESPONSABILIDADES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_68A_DESCUENTO_DENTISTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_69_DESCUENTO_TIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_70_SEGURO_AUTOMOVIL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_71D_DESCUENTO_CALZADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_72_FUNCIONARIOS_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_73_CUOTA_REPOSICION_EQ_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_74_UNIFORMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_75_DESCUENTOS_COMEDOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_77_CUOTA_SINDICAL_MUSICOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_78_ESTACIONAMIENTO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_78A_PAGO_BOLETOS_AVION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_79_AGUINALDO_SINDICATO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_80_AYUDA_PRO_FAMILIAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_81_MULTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_82_GASTOS_MEDICOS_MENORES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_83_GASTOS_MEDICOS_MAYORES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_84_DUPLICADO_GAFETE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_84A_LITE_SUPPORT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_84A_LITE_SUPPORT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        Call d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_87_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_91_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    End If
                    ' Provisions run for every "A" worker after the gate, whether or not
                    ' deductions ran. They come before the final totals.
                    Call c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_AYDE_Deportes_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                End If

                ' Fee-only path: fees, then IVA charged, IVA withheld and ISR on fees.
                ' p_01A_Honorarios also appears in the "A" block, but a mode has only one first
                ' letter, so it runs once.
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "C" Then
                    Call p_01A_Honorarios(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call d_51J_IVA_CAUSADO_HONORARIOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call d_51F_IVA_RETENIDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call d_51G_ISR_HONORARIOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                End If

                ' The final totals run for every calculated worker in any mode. PERC is computed
                ' again to include anything added after the first pass, then deductions, and last
                ' the net-pay routine, which follows both totals.
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                ' Workers not flagged for calculation get only this routine. No day, earning or
                ' deduction routine runs for them.
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If


        Catch ex As Exception
            ' Any exception ends the calculation at that point and is shown in a message box.
            ' It is then passed on to the caller, so the half computed concepts are not taken
            ' as a finished result.
            MessageBox.Show("CLS_CRYSTAL_CIS.ProcesarCalculo : " & ex.Message)
            ' Throw with no operand rethrows the caught exception with its original stack trace.
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Interface entry for the year-end bonus run. It is a shorter sequence: bonus days and
    ''' earning, totals, tax by the bonus concept's rule, a few deductions, then totals and net pay.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                 ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try

            If mTRABAJADOR.CalcularNomina Then

                ' Bonus days, bonus earning and its adjustment come first. The totals then give
                ' PERC, exempt and taxable amounts for the tax steps below.
                c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The tax method depends on concept "30"'s Reglamento rather than on the period's
                ' tax table. 80 uses the same ISPTProyectaPeriodo switch as the regular run. 86
                ' uses the rule-86 routine. Any other value computes no income tax in this run.
                If mCONCEPTOS("30").Reglamento = 80 Then

                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1 ' anterior
                            Call d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2 ' proyectando
                            Call d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3 ' subsidio por empleo mensual proyectando
                            Call d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                    End Select
                End If
                If mCONCEPTOS("30").Reglamento = 86 Then
                    Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' Only support, savings-fund loan, advance and adjustment deductions apply to the
                ' bonus run. No gate on PERC guards them.
                Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call d_63_PRES_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Totals are recomputed after deductions. This run calls
                ' c_CHEQ_NOMINA_ELECTRONICA_ for net pay and runs c_DOS_POR_CIENTO_SN_ after it.
                ' The regular run calls that routine among the provisions, before its final
                ' totals.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If
        Catch ex As Exception
            ' Same handling as the regular run: show the message, then rethrow so the caller sees
            ' the failure.
            MessageBox.Show("ProcesarCalculoAguinaldo : " & ex.Message)
            Throw
        End Try
    End Sub




End Class
