' Entry points of I_FORMULARIO that turn one worker and one period into payroll concepts held in
' mCONCEPTOS. Each entry point checks the worker's CalcularNomina flag and then calls the
' calculation routines in a fixed order. Each routine writes concepts into mCONCEPTOS, where later
' routines read them by key, such as "PERC", "DNOM", "DVAC" and "30". The global gPARAMS02 decides
' which branch runs: the first character of Modo_Operacion picks full payroll or fee-only work,
' and ISPTProyectaPeriodo picks the income-tax method. Option Strict Off lets these calls and
' comparisons go through late binding and implicit conversions.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports CoreFoundation
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL
    Implements I_FORMULARIO

#Region "Procesar Calculo"

    ''' <summary>
    ''' Builds one worker's regular payroll into mCONCEPTOS. The order of the calls matters. Day
    ''' counts come first, then earnings, then the earnings totals that the tax test reads, then tax
    ''' and deductions, then provisions, and the final totals come last. Any exception is shown in a
    ''' message box and then rethrown, so the caller can tell a failed calculation from a finished
    ''' one.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina

        ' Any exception raised in the routines below lands in the Catch at the end of this method,
        ' so a half-built mCONCEPTOS is never returned as if it were finished.
        Try

            ' When the flag is off, none of the routines below run, and the only routine called is
            ' c_NO_CALCULADO_INCAPACITADO in the Else branch.
            If mTRABAJADOR.CalcularNomina = True Then


                ' The day-count routines run before the operation-mode check, so they run in every
                ' mode. They come before the earnings, and the tax test further down reads the
                ' DNOM and DVAC totals from mCONCEPTOS.
                c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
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

                ' Category and payroll type are trimmed before they are compared. For example,
                ' Categoria " SEMANAL " with TipoNomina 5 runs the seventh-day count. The same
                ' category with TipoNomina 6 skips it and takes the branch further down that pays
                ' proportional vacation and the bonus instead.
                If (mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6") Then
                    c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' Only the first character of Modo_Operacion counts, so "A" and any longer value
                ' that starts with "A" run this full payroll block. This test and the "C" test
                ' below are separate Ifs. A mode that starts with any other letter runs neither
                ' block and goes straight to the final totals.
                If (Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A") Then

                    ' Salary and the two fee concepts come first among the earnings. They receive
                    ' the annual, balance and overtime collections along with the period data.
                    p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_01A_Honorarios(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_01B_HonorariosAsimilables(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                    If (mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6") Then
                        ' This has the same condition as the seventh-day count above. The money
                        ' for the seventh day is computed only when its day concept was produced
                        ' in this same run.
                        p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    End If

                    ' Each absence and leave routine here follows its matching day count from the
                    ' block above.
                    p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' Overtime routines get the overtime collection directly. The double-hours and
                    ' fixed-overtime concepts follow the general overtime one.
                    p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                    p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

                    p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_13A_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' This is the exact complement of the seventh-day test. Weekly payrolls of
                    ' type 6 get proportional vacation and the bonus computed inside the regular
                    ' payroll (p_30_AGUINALDONOM_, not the p_30_AGUINALDO_ that the bonus run
                    ' uses).
                    If (mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim = "6") Then
                        p_20A_VacacionesProporcionNom(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        p_30_AGUINALDONOM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    End If

                    ' Vacation pay and vacation premium run for every payroll type in this mode,
                    ' after the type-6 proportional vacation above.
                    p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' The punctuality, attendance and productivity awards receive the annual and
                    ' balance collections along with the period data.
                    p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_40B_PREMIO_PUNTUALIDAD_A_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_41A_PREMIO_ASISTENCIA_A_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_41C_PREMIO_ASISTENCIA_CC_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' p_42_FondoAhorro receives the literal "N" as its last argument here. The
                    ' routine itself decides how that flag is used.
                    p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_45A_ComplementoVales(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                    ' The incapacity subsidy and the net-salary adjustment are the last earnings
                    ' before the totals.
                    p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' The totals for earnings, exempt earnings and taxable earnings are built
                    ' here, before any tax routine. The test that opens the tax block reads the
                    ' PERC total produced by this call. The fixed food-voucher discount that
                    ' follows runs whether or not that test passes.
                    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '***************************************************************
                    'DESCUENTOS DE TIPO FIJO - VALES DE DESPENSA SIEMPRE FIJOS
                    '***************************************************************
                    d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '***************************************************************

                    'IMPUESTO SOBRE LA RENTA
                    If (mCONCEPTOS("PERC").Total <> 0 And (mCONCEPTOS("DNOM").Total <> 0 Or mCONCEPTOS("DVAC").Total <> 0)) Then

                        ' Runs only when PERC is nonzero and DNOM or DVAC is nonzero. For example,
                        ' PERC 5000 with DNOM 0 and DVAC 3 enters this block. PERC 5000 with both
                        ' day totals at 0 skips all tax and deductions, but the provisions after
                        ' the block still run.
                        fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")
                        'con el parametro N de inclucion de ispt no se bajarar ningun saldo ni ninguna deduccion debido a que es un calculo interno
                        'ISPT
                        If mPERIODO.Tabla_Ispt.Trim = "99" Then
                            ' Table "99" lets ISPTProyectaPeriodo pick the method: 1 for
                            ' per-period, 2 for projected, 3 for projected with monthly subsidy.
                            ' Any other value matches no Case, so no base ISR routine runs from
                            ' this Select.
                            Select Case gPARAMS02.ISPTProyectaPeriodo
                                Case 1
                                    d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 2
                                    d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 3
                                    d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                            End Select
                        Else
                            'ISPT POR DEFAULT POR TABLA MENSUAL 
                            d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If

                        ' The ISR adjustments below run whatever table or method was chosen above,
                        ' so they follow the base tax that was computed, if any.
                        d_51B_ISR_RLISR_ART_148142_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51C_ISR_INDEM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        ' The regulation-86 tax routine also runs here, inside the regular
                        ' payroll. The bonus run calls it only when concept 30 is marked with
                        ' regulation 86.
                        d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' The credit adjustment is the only one in this group that also receives
                        ' the balance collection.
                        d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)


                        ' The annual adjustment and the employment-subsidy complement come after
                        ' every other ISR step.
                        d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        'IMCUOTAS
                        d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        ' These IMSS-related routines follow the main IMSS deduction called just
                        ' above.
                        d_52A_IMSS_CESENTIA_VEJEZ_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_52D_DEVOLUCION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        '***************************************************************
                        'DESCUENTOS DE TIPO FIJO - CUOTA SIND. EXTRAORD., CUOTA SIND. DEFUNCION, VALES DESPENSA SIEMPRE FIJOS
                        '***************************************************************

                        d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        ' These union and fixed discounts come after tax and social security.
                        d_53B_CUOTA_SINDICAL_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_53C_SEGURO_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_53D_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '***************************************************************

                        d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                        ' The savings-fund deduction just above gets both the balance and annual
                        ' collections. The advance on the fund comes right after it.
                        d_54D_ANTICIPO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' The INFONAVIT credit, reimbursement and complement run in this order,
                        ' each after the one before.
                        d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_56B_REEMBOLSO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        ' The union-dues routines receive the annual collection.
                        d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        d_58A_SEGURO_VIDA_CROC_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        d_58B_OTROS_DESCUENTOS_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                        d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_60A_SEGURO_VIDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_65A_GASTOS_FUNERALES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                        d_65B_ANTICIPO_CAJA_CHICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_65F_ReposicionTarjeta_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        d_67_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_68_RESPONSABILIDADES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_68A_DESCUENTO_DENTISTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_69_DESCUENTO_TIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_70_SEGURO_AUTOMOVIL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_71D_DESCUENTO_CALZADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_72_FUNCIONARIOS_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_73_CUOTA_REPOSICION_EQ_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_74_UNIFORMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_75_DESCUENTOS_COMEDOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                        d_77_CUOTA_SINDICAL_MUSICOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_78_ESTACIONAMIENTO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_78A_PAGO_BOLETOS_AVION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_79_AGUINALDO_SINDICATO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_80_AYUDA_PRO_FAMILIAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_81_MULTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_82_GASTOS_MEDICOS_MENORES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_83_GASTOS_MEDICOS_MAYORES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                        d_84_DUPLICADO_GAFETE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_84A_LITE_SUPPORT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_84A_LITE_SUPPORT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_87_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' Two separate payroll-advance discount routines run at the end of the
                        ' deductions.
                        d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_91_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    End If

                    ' Provisions run in full-payroll mode whether or not the tax block above ran.
                    ' This lets a period with earnings but no payable days still record employer
                    ' provisions.
                    c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' The sports concept and the two-percent concept close the full-payroll block.
                    ' In this method they run only in mode "A".
                    c_AYDE_Deportes_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End If
                '*********************************************************************************************************************************************
                '*********************************************************************************************************************************************
                '*********************************************************************************************************************************************
                If (Mid(gPARAMS02.Modo_Operacion, 1, 1) = "C") Then

                    ' In fee mode only the fees earning is computed, followed by VAT charged, VAT
                    ' withheld and fee ISR. The day counts from the top of the method have already
                    ' run.
                    p_01A_Honorarios(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    d_51J_IVA_CAUSADO_HONORARIOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    d_51F_IVA_RETENIDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    d_51G_ISR_HONORARIOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                End If


                ' The final totals run for every mode once the flag is on. PERC is rebuilt here,
                ' so any earning added after the earlier total is included. The deductions total
                ' and net pay follow.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else

                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception
            ' The message names the method before the exception text. Throw with no argument
            ' rethrows the same exception with its stack trace.
            MessageBox.Show("CLS_CRYSTAL.ProcesarCalculo : " & ex.Message)
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Builds the year-end bonus payroll, which has only concept 30 as its earning. The totals at
    ''' 328-330 must run before the tax, because the tax routines follow them. Errors are shown in a
    ''' message box and then rethrown.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo

        ' On any error, the Catch at the end shows a message and rethrows.
        Try

            ' A worker with the flag off gets only c_NO_CALCULADO_INCAPACITADO.
            If mTRABAJADOR.CalcularNomina = True Then


                ' Unlike the regular payroll, there are no day counts, no operation-mode check and
                ' no test on PERC or DNOM before the tax.
                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                'IMPUESTO SOBRE LA RENTA
                If (mCONCEPTOS("30").Reglamento = 80) Then
                    ' The tax path depends on the regulation field of concept 30. Regulation 80
                    ' picks one of the three ISR methods through ISPTProyectaPeriodo, with no
                    ' Tabla_Ispt check. Regulation 86 uses the regulation-86 routine. Any other
                    ' value computes no ISR here.
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1
                            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2
                            d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3
                            d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                    End Select

                ElseIf (mCONCEPTOS("30").Reglamento = 86) Then

                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End If

                ' The annual adjustment and alimony run for either regulation, and also when no
                ' ISR was computed.
                d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' PERC is rebuilt after the deductions, just before the deductions total and net
                ' pay, as in the regular payroll's final step.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The two-percent concept runs after net pay here. In the regular payroll it runs
                ' only in mode "A", with the provisions.
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            Else

                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If


        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL.ProcesarCalculoAguinaldo : " & ex.Message)
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Pays out the savings fund: first the worker's part, then the company's part, then the
    ''' combined liquidation concept, then the totals and net pay. No tax or deduction routine is
    ''' called. When CalcularNomina is off, no routine runs at all and mCONCEPTOS is left as it was
    ''' passed in. This differs from the other two methods, which call c_NO_CALCULADO_INCAPACITADO
    ''' in that case.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro

        Try

            If mTRABAJADOR.CalcularNomina = True Then

                ' Both refunds come before the liquidation concept, so p_44Z_LIQFAEMPTRAB_ runs
                ' after both have written their concepts.
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The earnings, exempt and taxable totals are built from the three refund
                ' concepts. PERC is then taken again right before the deductions total and net
                ' pay.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' This method and the bonus run use c_CHEQ_NOMINA_ELECTRONICA_. The regular
                ' payroll uses c_CHEQ_NOMINA_ELECTRONICA2_.
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception
            ' The message names the method, and Throw passes the same exception on to the caller.
            MessageBox.Show("CLS_CRYSTAL.ProcesarCalculoFondoAhorro : " & ex.Message)
            Throw
        End Try

    End Sub

#End Region

End Class
