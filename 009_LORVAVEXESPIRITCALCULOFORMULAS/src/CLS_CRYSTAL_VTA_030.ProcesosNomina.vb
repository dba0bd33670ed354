' Computes one worker's regular payroll and year-end bonus payroll by calling concept routines in
' a fixed order. Each routine reads and writes values in the shared mCONCEPTOS collection, keyed
' by concept codes such as "PERC", "DNOM" and "30". The regular run first counts days, then picks
' a block by the first character of gPARAMS02.Modo_Operacion: "A" for full earnings, deductions
' and employer provisions, or "C" for fees only. Both runs finish by recomputing earnings,
' deductions and net pay. A worker whose CalcularNomina is False gets only the not-calculated
' step. Any exception is shown in a message box and rethrown.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports MINETRA.CONSTANTES
Imports LORVAVEX.ESPIRIT.MOD_RUTINAS
Imports LORVAVEX.ESPIRIT.MOD_POLIZAS_FORMULAS
Imports Espirit_INVERT.MOD_POLIZAS
Imports Espirit_INVERT.MOD_CONCEPTOS
Imports LORVAVEX.LOGICA.MOD_varios
Imports LORVAVEX.ESPIRIT.MOD_RUTINAS_NOMINAS



Partial Public Class CLS_CRYSTAL_VTA_030
    Implements I_FORMULARIO

    ''' <summary>
    ''' The six collections are passed on unchanged. mSALDOS and mHORAsEXTRAS reach only the
    ''' routines whose signatures take them, so most concept routines see only the worker, period
    ''' and concepts.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(mTRABAJADOR As CLS_TRABAJADORc,
                                     mPERIODO As CLS_PERIODO,
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     mSALDOS As CLS_SALDOS_COLLECTION,
                                     mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                     mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        ''****************************************** 
        ''*** DIAS VACIOS NO VALIDOS / VARIABLES ***
        ''******************************************
        Try
            ' When this is False, control goes straight to c_NO_CALCULADO_INCAPACITADO, and none
            ' of the day counts, mode blocks or final totals run.
            If mTRABAJADOR.CalcularNomina Then
                ''*******************************************************************
                ''*** DIAS QUE PERCIBEN UN SUELDO O QUE SE RESTARAN EN ESTE CASO ***
                ''*******************************************************************

                Call c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Each day-count routine gets only the worker, period and concepts, so its result
                ' reaches later steps only through mCONCEPTOS.
                Call c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DINCAP_DiasIncapacidadEG(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIAST_DiasIncapacidadRT(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' c_DAUS runs only after every individual absence and leave count above has been
                ' set for this period.
                Call c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' DVIG is one of the four day totals the deduction condition checks. It is set
                ' here in every calculated run, whatever the operating mode.
                Call c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' DNOM is computed after all the other day counts, and the deduction condition
                ' reads it together with DVIG and DVAC.
                Call c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' VB's And does not short-circuit, so both sides are evaluated. Example: Categoria
                ' "SEMANAL " trims to "SEMANAL". With TipoNomina 1 the seventh-day count runs.
                ' With TipoNomina 6 it is skipped, and mode A takes the proportional vacation and
                ' bonus at the later check with = "6" instead.
                If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                    ' The seventh-day count is taken before the mode check, so it is present even
                    ' when mode "C" runs or no mode runs. The earning p_02_SeptimoDia uses the
                    ' same condition.
                    Call c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                ''*****************************************************************
                ''*** PERCEPCIONES
                ''*****************************************************************
                If Mid$(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                    ' Mid$ takes only the first character, so a mode such as "AB" still selects
                    ' this block. Modes A and C are separate If blocks, but one character can't
                    ' equal both, so at most one of them runs per worker. The fixed "N" passed
                    ' here is also passed to p_05, p_42, fnAplicaPercepciones and the ISPT and
                    ' IMSS steps below.
                    Call p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    ' Fees are calculated here in mode A. Mode C calls the same routine with the
                    ' same arguments, and there it is followed by IVA and ISR on fees.
                    Call p_01A_Honorarios(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_01B_HonorariosAsimilables(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                        ' This repeats the seventh-day condition from above, so the earning is
                        ' computed exactly when the day count was.
                        Call p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    End If

                    ' The absence and leave earnings run after every day count has been set, so
                    ' any day total they take from mCONCEPTOS is current for this period.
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
                    ' p_08A_CompensacionCCT is also called by the profit-sharing run. There it
                    ' runs after the profit-sharing payment and before that run's totals.
                    Call p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' p_10_HORAS_EXTRAS_ and p_10C_HORAS_EXTRAS_FIJAS_ take the overtime
                    ' collection directly, without mANUALES or mSALDOS. p_10A_HorasDobles, between
                    ' them, takes the full parameter set.
                    Call p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                    Call p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

                    ' From here to p_32B, most earnings get only the worker, period and concepts.
                    ' The exceptions are p_13, which gets the full set, and p_21 and
                    ' p_30_AGUINALDONOM_, which also get mANUALES.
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

                    ' This is the complement of the seventh-day test for weekly periods. A weekly
                    ' period of TipoNomina 6 gets proportional vacation and a payroll bonus here
                    ' instead of a seventh day. Periods that are not "SEMANAL" get neither.
                    If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim = "6" Then
                        Call p_20A_VacacionesProporcionNom(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call p_30_AGUINALDONOM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    End If

                    ' p_20_VACACIONES_ runs for every mode-A worker. When the weekly type-6 branch
                    ' ran, it comes after the proportional vacation call.
                    Call p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The vacation premium is one of the few earnings here that also receives the
                    ' annual collection mANUALES.
                    Call p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Call p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    'p_26_REESTRUCTURA (Codigo 26 al 26A No existen en sistema)    '
                    Call p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' p_29_BONO_ is also the first step of the special-period run, where the
                    ' Reglamento of concept "29" picks the tax method.
                    Call p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' The punctuality, attendance and productivity premiums all take the full
                    ' parameter set, including balances and overtime.
                    Call p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_40B_PREMIO_PUNTUALIDAD_A_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_41A_PREMIO_ASISTENCIA_A_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_41C_PREMIO_ASISTENCIA_CC_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' The savings-fund earning runs with a fixed "N". The matching savings-fund
                    ' deduction d_54_FONDO_AHORRO_ comes later, inside the deduction condition, so
                    ' it is skipped whenever that condition fails.
                    Call p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    Call p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_45A_ComplementoVales(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    'p_48_AYUDA_DESPACHADOR -- Inactivo                       '***
                    Call p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    'p_51_ISPT NO debe ser una percepción                        '***
                    'p_52_IMSS NO debe ser una percepción                        '***

                    ' p_53_VALES_DESPENSA NO debe ser una percepción        '***                      '***

                    'p_55_OTROS_OFICIOS NO debe ser una percepción             '***
                    'p_56_CreditoInfonavit NO debe ser una percepción          '***
                    Call p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' Percepciones are applied once every p_ routine has run, and the totals,
                    ' exempt and taxable amounts follow right after it.
                    Call fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    'Aplicando Totales                                      '***
                    Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Exempt amounts are totalled right after perceptions and before the taxable
                    ' amount. The bonus, savings-fund and special-period runs use the same order.
                    Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The taxable earnings are set here, before any ISPT step. The deduction
                    ' condition that follows tests PERC, not this taxable value.
                    Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' This step sits after the totals but outside the deduction condition, so it
                    ' runs in mode A even when deductions are skipped.
                    Call d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ''*****************************************************************
                    ''*** DEDUCCIONES PARA CALCULO DE ISPT E IMSS ***
                    ''*****************************************************************
                    ' Se justifica si se prestaron servicios entonces se justifica el descuento  '***
                    If mCONCEPTOS.Item("PERC").Total <> 0 And _
                    (mCONCEPTOS.Item("DNOM").Total <> 0 Or mCONCEPTOS.Item("DVIG").Total <> 0 Or _
                    mCONCEPTOS.Item("DPEND").Total <> 0 Or mCONCEPTOS.Item("DVAC").Total <> 0) Then

                        ' Worked example of the condition above: PERC 500 with DNOM 0, DVIG 0,
                        ' DPEND 0 and DVAC 3 runs this block, while PERC 0 skips it whatever the
                        ' day counts are. The balance and deduction step comes first in the block,
                        ' before any tax, with True and "N" as fixed arguments.
                        Call fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")
                        ' Tabla_Ispt is trimmed, so "99" with spaces still takes the
                        ' ISPTProyectaPeriodo path. Any other table uses d_51_ISPT_SegunTabla.
                        If mPERIODO.Tabla_Ispt.Trim = "99" Then
                            ' With table "99", the ISPT method depends on ISPTProyectaPeriodo.
                            ' There is no Case Else, so a value other than 1, 2 or 3 computes no
                            ' ISPT here, and the later ISR adjustments still run.
                            Select Case gPARAMS02.ISPTProyectaPeriodo
                                Case 1  'Dias Laborados
                                    Call d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 2  'Proyeccion 
                                    Call d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 3  'Proyeccion ; ISPT - Subsidio.
                                    Call d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                            End Select
                        Else
                            'd_51_I S P T (Segun Tablas Generales)                    '***

                            Call d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If
                        ' The ISR adjustments and subsidy steps come after the base ISPT call in
                        ' either branch.
                        Call d_51B_ISR_RLISR_ART_148142_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_51C_ISR_INDEM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        ' d_51D_ISR_AJUSTE_ANUAL_ here and d_51D_AjusteAnualIspt further down are
                        ' separate routines, and both are called every time this block runs.
                        Call d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        ' The same rule-86 step runs unconditionally here, but the year-end bonus
                        ' runs it only when concept 30 uses rule 86.
                        Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' d_51C_AJUSTE_CREDITO_ is the only ISR step here that takes the balances
                        ' collection without the annual or overtime ones.
                        Call d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                        Call d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        ' IMSS and its related steps come after all the ISR and subsidy steps.
                        Call d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                        Call d_52A_IMSS_CESENTIA_VEJEZ_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_52D_DEVOLUCION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        ' The union and funeral deductions take different parameter sets. Only
                        ' d_53A gets the full set.
                        Call d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_53B_CUOTA_SINDICAL_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_53C_SEGURO_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' d_53D_VALES_DESPENSA_ runs only inside this condition, while
                        ' d_53_VALES_DESPENSA_ ran earlier regardless of it.
                        Call d_53D_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' The savings fund deduction receives the balance and annual collections,
                        ' unlike most deductions here.
                        Call d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                        ' The savings-fund advance runs right after the savings-fund deduction and
                        ' takes only the worker, period and concepts.
                        Call d_54D_ANTICIPO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' Alimony comes after tax, IMSS and the savings fund here. It also follows
                        ' tax in the bonus, PTU and special-period runs.
                        Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' The three INFONAVIT steps run in the order credit, refund, complement.
                        ' Only the credit and the complement take the full parameter set.
                        Call d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_56B_REEMBOLSO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        Call d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        ' The union dues and the two union deductions after them each also receive
                        ' mANUALES.
                        Call d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Call d_58A_SEGURO_VIDA_CROC_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Call d_58B_OTROS_DESCUENTOS_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                        Call d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_60A_SEGURO_VIDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' d_65A_GASTOS_FUNERALES_ takes the balances collection, unlike the other
                        ' 65-series deductions.
                        Call d_65A_GASTOS_FUNERALES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                        Call d_65B_ANTICIPO_CAJA_CHICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_65F_ReposicionTarjeta_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' d_66_SEGURO_VIVIENDA_ is the only deduction from here to the end of the
                        ' block that also receives mANUALES.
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

                        ' d_90 and d_91 close the deduction block. d_90 is also one of the three
                        ' deductions in the year-end bonus run.
                        Call d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_91_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    ''****************************
                    ''*** PROVISIONES PATRONALES ***
                    ''****************************

                    Call c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' These employer provisions run in mode "A" whether or not the deduction block
                    ' ran.
                    Call c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The bonus, vacation, SAR and vacation-premium provisions each take only the
                    ' worker, period and concepts.
                    Call c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_AYDE_Deportes_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '***

                    ' c_DOS_POR_CIENTO_SN_ is the last mode-A step. It is also called at the end
                    ' of the bonus, PTU and special-period runs, but not in mode C.
                    Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ''###############################
                ''### HONORARIOS ASIMILABLES  ###
                ''###############################
                If Mid$(gPARAMS02.Modo_Operacion, 1, 1) = "C" Then
                    ' Mode "C" calculates only fees and their IVA and ISR. No other earnings,
                    ' deductions or provisions are calculated.
                    Call p_01A_Honorarios(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' IVA caused on fees is computed before IVA withheld and ISR on fees. All
                    ' three run after the fee amount itself is set.
                    Call d_51J_IVA_CAUSADO_HONORARIOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call d_51F_IVA_RETENIDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call d_51G_ISR_HONORARIOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                End If

                ' Final totals and net pay are always recomputed for a calculated worker,
                ' including when neither mode block ran. The regular payroll uses the
                ' electronic-payroll routine ending in 2, and the year-end bonus uses the one
                ' without it.
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' In mode C these totals pick up the fee and its IVA and ISR. In mode A they are
                ' recomputed after the deductions and provisions.
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                ' A worker who is not calculated gets this single step. The final totals above
                ' don't run for them.
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception
            ' The exception is shown to the user and then passed on to the caller. Calls after
            ' the failing one don't run, so the concepts keep whatever values had been set up to
            ' that point.
            MessageBox.Show("CLS_CRYSTAL_VTA_030.ProcesarCalculo : " & ex.Message)
            ' A bare Throw rethrows the same exception with its original stack trace once the
            ' message box is closed.
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Year-end bonus payroll: it counts bonus days, pays concept 30 plus an adjustment, taxes it
    ''' by concept 30's rule, applies a few deductions and computes net pay.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        mSALDOS As CLS_SALDOS_COLLECTION,
                                        mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        ''****************************************** 
        ''*** DIAS VACIOS NO VALIDOS / VARIABLES ***
        ''****************************************** 
        Try
            ' As in the regular payroll, a worker not to be calculated gets only the
            ' not-calculated step.
            If mTRABAJADOR.CalcularNomina Then

                ''******************************************************************* 
                ''*** PERCEPCIONES DE ESTE MES QUE SE RESTARAN EN ESTE CASO ***
                ''*****************************************************************
                Call c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The bonus amount gets the annual collection. p_890Z_AJUSTE_ runs right after it,
                ' before perceptions are totalled.
                Call p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Call p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The taxable bonus total is set before the Reglamento test below chooses the tax
                ' routine.
                Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Rule 80 uses the same ISPTProyectaPeriodo choice as the regular payroll, and
                ' rule 86 uses the rule-86 step. Any other rule computes no tax on the bonus.
                If mCONCEPTOS.Item("30").Reglamento = 80 Then
                    ' Unlike the regular payroll, there is no Tabla_Ispt "99" check here. Rule 80
                    ' always goes through ISPTProyectaPeriodo, and d_51_ISPT_SegunTabla is never
                    ' called. A value other than 1, 2 or 3 withholds nothing.
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1  'Dias Laborados
                            Call d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2  'Proyeccion 
                            Call d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3  'Proyeccion ; ISPT - Subsidio.
                            Call d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                    End Select
                ElseIf mCONCEPTOS.Item("30").Reglamento = 86 Then
                    ' Example: concept 30 with Reglamento 86 skips the Select above and gets only
                    ' this step. Reglamento 0 skips both and goes straight to alimony.
                    Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                ' Only these deductions apply to the year-end bonus. There is no deduction
                ' condition here, unlike the regular payroll.
                Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' d_63_PRES_CAJA_AHORRO_ appears only in this bonus run, not in the regular
                ' deduction block.
                Call d_63_PRES_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' d_590Z_AJUSTE_ runs after the three deductions and before the totals are
                ' recomputed.
                Call d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The totals are recomputed after the deductions so net pay includes them.
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' c_DOS_POR_CIENTO_SN_ follows net pay, as it does at the end of mode A.
                Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                ' As in the regular payroll, no totals are recomputed for a worker who isn't
                ' calculated.
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoAguinaldo : " & ex.Message)
            ' The exception is rethrown after the message, so the caller sees the failure and the
            ' remaining steps for this worker don't run.
            Throw
        End Try
    End Sub

End Class
