' Computes one employee's regular payroll and year-end bonus by calling a fixed sequence of
' concept routines. Each routine receives the employee, the period and the shared concept
' collection, and some also get annual concepts, balances and overtime. The concept collection is
' the shared state: day counters run first, then earnings, then totals and taxable base, then tax
' and deductions, and closing totals last, so each later routine can read what earlier ones left
' there. Which branches run depends on the employee's CalcularNomina flag, the first character of
' gPARAMS02.Modo_Operacion, the period's category, payroll type and ISPT table,
' gPARAMS02.ISPTProyectaPeriodo, and, for the bonus, concept 30's Reglamento. Both entry points
' show any exception in a message box and rethrow it.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO.ISPT.LISR.RLISR15
Imports LORVAVEX.ESPIRIT.CALCULO.ISPT.LISR.RLISR36
Imports LORVAVEX.Minetra.Proc
Imports LORVAVEX.ESPIRIT.CALCULO.Funciones
Imports LORVAVEX.ESPIRIT.CALCULO.IMSS
Imports LORVAVEX.ESPIRIT.CALCULO.ISPT
Imports LORVAVEX.ESPIRIT.CALCULO.ISPT.LISR.RLISR14
Imports LORVAVEX.ESPIRIT.CALCULO.ISPT.LISR.RLISR94


Partial Public Class CLS_CRYSTAL_B2B_513
    Implements I_FORMULARIO

    ''' <summary>
    ''' Runs the regular payroll for one employee by calling routines strictly one after another
    ''' against the same mCONCEPTOS. A new call that reads another concept's value must go after the
    ''' routine that sets that concept. mANUALES, mSALDOS and mHORAsEXTRAS are handed only to the
    ''' routines whose signatures take them.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        ' An exception ends this employee's calculation at the failing call. Concepts set before
        ' that call keep their values, and the exception is passed on to the caller.
        Try
            ' When CalcularNomina is False, no day, earning, tax, deduction or total routine runs
            ' for this employee, and only c_NO_CALCULADO_INCAPACITADO in the Else branch is
            ' called.
            If mTRABAJADOR.CalcularNomina = True Then
                '------------------------------------DIAS AUXLIARES-------------------------------------------
                Call c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The day counters run before any earning routine, so the earnings section can
                ' read the day counts. Each counter takes only the employee, the period and the
                ' concept collection.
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
                Call c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' c_DVIG_DiasTrabajados and c_DNOM_DiasDeNomina are called after every absence,
                ' leave, rest and vacation counter. DVIG and DNOM are later among the day totals
                ' that decide whether the deduction block runs.
                Call c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The seventh-day count runs only for weekly periods whose TipoNomina, converted
                ' to text and trimmed, is not "6". VB's And evaluates both sides, so both
                ' properties are always read. Example: Categoria " SEMANAL " with TipoNomina 1
                ' runs the count. The same category with TipoNomina 6 skips it and instead reaches
                ' the proportional vacation and in-payroll bonus calls further down.
                If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                    Call c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                '------------------------------------------------------------------------------------------------
                '------------------------------------------EMPLEADOS---------------------------------------------
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then

                    '---------------------------------------PERCEPCIONES---------------------------------
                    '-------------------------------DEVENGADO NORMAL--------------------------
                    '--01 Sueldo
                    Call p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    ' This block is mode A, chosen when the first character of Modo_Operacion is
                    ' "A". The honorarium routines also run here, and p_01A_Honorarios is the
                    ' first call of mode C as well.
                    Call p_01A_Honorarios(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_01B_HonorariosAsimilables(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '02 Septimo Dia
                    If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                        ' The seventh-day earning uses the same weekly, non-"6" test as its day
                        ' counter, so it runs exactly when that day count was computed in this
                        ' pass.
                        Call p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    End If

                    '02A Falta Injustificada
                    Call p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '02B Incapacidad Enfermedad y Guerra
                    Call p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '02C Incapacidad Maternidad
                    Call p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '02D Incapacidad por Riesgo de Trabajo
                    Call p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '02E Permiso Solidario
                    Call p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '02F Permiso Sin Sueldo
                    Call p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '02G Retardos
                    Call p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '02H Suspendido
                    Call p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                    ' 02I Permiso Con Sueldo
                    Call p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    '02P Permiso Paternidad
                    Call p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '03 Comisiones
                    Call p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '04 Cuartos Extras
                    Call p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '05 Dias Pendientes 
                    Call p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")


                    '06 Rembolso Infonavit se da de alta en los modos de operación que se requiera
                    Call p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    Call p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    Call p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    '10 Horas Extras
                    Call p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

                    '10A Horas Dobles
                    Call p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                    '10C Horas Extras Fijas
                    Call p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

                    '12 Compensacion Salario
                    Call p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    '13 Compensacion Ejecutiva
                    Call p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' p_13A_COMPENSACION_EJECUTIVA_ runs directly after p_13 but takes only the
                    ' employee, the period and the concepts, without annual concepts, balances or
                    ' overtime.
                    Call p_13A_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '14 Compensacion Renta
                    Call p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    '15 Turnos dobles
                    Call p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'devolucion de Fonacot
                    Call p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'compensación gratificación vacaciones
                    Call p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    Call p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '--19--PRIMA_DOMINICAL
                    Call p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' This is the reverse of the seventh-day test: only weekly periods of
                    ' TipoNomina "6" get proportional vacations and the in-payroll bonus, and
                    ' these run before p_20_VACACIONES_. Example: weekly TipoNomina 6 calls p_20A,
                    ' p_30 and then p_20. Weekly TipoNomina 1 calls only p_20.
                    If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim = "6" Then
                        Call p_20A_VacacionesProporcionNom(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        'Es aguinaldo en nominas semanales cuando hay rotación
                        Call p_30_AGUINALDONOM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    End If


                    ' The vacation, vacation premium and prior-year premium routines run for every
                    ' mode A employee whatever the period category. Only p_21 also receives
                    ' mANUALES.
                    Call p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Call p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '22 Premio por Produccion
                    Call p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '24 Descuento por pago en exceso
                    Call p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '25 Incentivos 
                    Call p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '28 AYUDA POR DEFUNCION
                    Call p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    ' p_29_BONO_ and p_29_OTRAS_PERCEPCIONES_ are separate routines that share the
                    ' 29 prefix, with p_29B between them.
                    Call p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '-------------------------------------------------
                    '29B Bono Productivisidad (incaapacitados) 
                    Call p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '29 Otras percepciones
                    Call p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' The punctuality, attendance and productivity premiums from p_40 through
                    ' p_41E all take the full argument set, so each can read balances and overtime
                    ' as well as concepts.
                    Call p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    Call p_40B_PREMIO_PUNTUALIDAD_A_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    Call p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_41A_PREMIO_ASISTENCIA_A_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_41C_PREMIO_ASISTENCIA_CC_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '42 Fondo de ahorro 
                    Call p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                    Call p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    Call p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    'AJUSTE EN VALES DESPENSA
                    Call p_45A_ComplementoVales(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' p_46_SUBSIDIO_POR_INCAP_ and p_50_AJUSTE_SUELDOS_NETOS_ run before
                    ' fnAplicaPercepciones and the totals, with the other earnings.
                    Call p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '50 Ajuste de Suelos netos
                    Call p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    ' p_56B_RembolsoInfonavit is an earnings call placed before the deduction
                    ' gate. It is separate from d_56B_REEMBOLSO_INFONAVIT_, which runs inside the
                    ' gate.
                    Call p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' fnAplicaPercepciones is the last earnings call and gets mode flag "N".
                    ' Placing it here means the PERC, EXEN and PGR1 routines run after every
                    ' earning routine, including this one.
                    Call fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    '------------------------------------------------------------------------------------------
                    Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The exempt and taxable-base routines follow the first PERC pass in that
                    ' order. The ISPT routines inside the gate run after all three.
                    Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '-------------------------------------PERCEPCIONES DE MENSUAL---------------------------------------------
                    '53 Percepcion  de Vales
                    Call d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '-------------------------------------------------
                    'obtenemos el neto
                    If mCONCEPTOS("PERC").Total <> 0 And (mCONCEPTOS("DNOM").Total <> 0 Or mCONCEPTOS("DVIG").Total <> 0 Or mCONCEPTOS("DPEND").Total <> 0 Or mCONCEPTOS("DVAC").Total <> 0) Then
                        ' The block runs only when PERC is nonzero and at least one of DNOM, DVIG,
                        ' DPEND or DVAC is nonzero. And/Or don't short-circuit, so all five
                        ' lookups run. Example: PERC 2400 with DNOM 0, DVIG 0, DPEND 0 and DVAC 3
                        ' enters the block. PERC 0 skips every tax and deduction call below, while
                        ' the provisions and closing totals still run. fnAplicaSaldoSyDeducciones
                        ' is called first, with True and "N", before any ISPT routine.
                        Call fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")
                        '------------------------------------------------
                        '51 ISPT x mes
                        If mPERIODO.Tabla_Ispt.Trim = "99" Then
                            ' With a trimmed Tabla_Ispt of "99", the ISPT routine is picked by
                            ' gPARAMS02.ISPTProyectaPeriodo, and only setting 3 passes the mode
                            ' flag "N".
                            Select Case gPARAMS02.ISPTProyectaPeriodo
                                Case 1
                                    Call d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 2
                                    Call d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 3
                                    Call d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                                ' Any other setting, such as 0 or 4, lands in this empty Case
                                ' Else, so no ISPT routine runs, yet the ISR adjustments below
                                ' still run.
                                Case Else

                            End Select
                        Else
                            ' Any Tabla_Ispt other than "99" uses d_51_ISPT_SegunTabla and ignores
                            ' ISPTProyectaPeriodo entirely.
                            Call d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If
                        '------------------------------------------------
                        'AJUSTES ISR AL NETO
                        Call d_51B_ISR_RLISR_ART_148142_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        ' The ISR and subsidy adjustments from d_51B through d_51x run after
                        ' whichever ISPT routine was chosen, in a fixed order whatever the table.
                        Call d_51C_ISR_INDEM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        ' Here d_51x_REGLAMENTO_86_ runs for every employee who reaches this
                        ' block. The bonus run calls it only when concept 30 has Reglamento 86.
                        Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '51D Credito Al Salario
                        Call d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                        Call d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        '51E Subsidio al Neto
                        Call d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        ' The IMSS routines come after all ISR and subsidy steps. d_52_Imss gets
                        ' the mode flag "N", like the other mode A routines that take one.
                        Call d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                        Call d_52A_IMSS_CESENTIA_VEJEZ_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_52D_DEVOLUCION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        '53 Cuota Sindical
                        Call d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call d_53B_CUOTA_SINDICAL_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_53C_SEGURO_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        'AJUSTE EN VALES DESPENSA
                        Call d_53D_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        '54 Percepcion Fondo de Ahorro
                        Call d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                        ' d_54D_ANTICIPO_FONDO_AHORRO_ runs right after d_54_FONDO_AHORRO_, which
                        ' is the only savings-fund call here that receives both balances and
                        ' annual concepts.
                        Call d_54D_ANTICIPO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '55 Pensiones auimenticias
                        Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '56 Percepcion Credito Infonavit
                        Call d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        ' The Infonavit deductions run as credit, then refund, then complement,
                        ' with the complement last of the three.
                        Call d_56B_REEMBOLSO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                        '58 SIND Cuota Sindical
                        Call d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Call d_58A_SEGURO_VIDA_CROC_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                        '58B CUOTA OTROS DESCUENTOS SINDICALES
                        Call d_58B_OTROS_DESCUENTOS_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                        '59 Comedor a Empleados
                        Call d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        Call d_60A_SEGURO_VIDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '61 Anticipo de Sueldo
                        Call d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        '----------------------------------------------------------------------------------------
                        '65      OTRAS DEDUCCIONES
                        Call d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        '----------------------------------------------------------------------------------------
                        '65A Gastos Funerales
                        Call d_65A_GASTOS_FUNERALES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                        Call d_65B_ANTICIPO_CAJA_CHICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        'DESCUENTOS POR LLAMADAS TARIFA FIJA
                        Call d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        'REPOSICION DE TARJETA
                        Call d_65F_ReposicionTarjeta_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                        '66 Seguro de vivienda
                        Call d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                        '67 Habitacion cuesta
                        Call d_67_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        'Descuentos por responsabilidades
                        Call d_68_RESPONSABILIDADES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_68A_DESCUENTO_DENTISTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        'Descuentos por compras en tiendas
                        Call d_69_DESCUENTO_TIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        'SEGURO DE AUTOMOVIL
                        Call d_70_SEGURO_AUTOMOVIL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        'DESCUENTOS POR COMPRAS DE CALZADO

                        Call d_71D_DESCUENTO_CALZADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '69 Funcionarios
                        Call d_72_FUNCIONARIOS_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        'CUOTA_REPOSICION_EQUIPO
                        Call d_73_CUOTA_REPOSICION_EQ_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        'UNIFORMES
                        Call d_74_UNIFORMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        Call d_75_DESCUENTOS_COMEDOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        Call d_77_CUOTA_SINDICAL_MUSICOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '079 Cuota Estacionamiento
                        Call d_78_ESTACIONAMIENTO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call d_78A_PAGO_BOLETOS_AVION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '080 Aguinaldo Sindicato
                        Call d_79_AGUINALDO_SINDICATO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        'Ayuda pro familiares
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


                        ' d_90 and d_91 are the last calls inside the gate. d_90 is also called in
                        ' the bonus run, where it has no gate.
                        Call d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        Call d_91_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    End If

                    'PROVISION DE IMSS Y SAR
                    Call c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The provisions sit outside the gate, so every mode A employee with
                    ' CalcularNomina True gets them, even when PERC or all the day totals were
                    ' zero.
                    Call c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' c_AYDE_Deportes_ and c_DOS_POR_CIENTO_SN_ are the last mode A calls, made
                    ' before the closing totals. The bonus run calls c_DOS_POR_CIENTO_SN_ after
                    ' its pay total instead.
                    Call c_AYDE_Deportes_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End If
                '--------------------------------------------------------------------------------
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "C" Then

                    ' Mode C, chosen when the first character of Modo_Operacion is "C", runs only
                    ' the honorarium earning and its IVA and ISR routines. Since Modo_Operacion
                    ' has a single first character, at most one of the A and C blocks runs, and
                    ' with any other character neither runs and only the closing totals execute.
                    Call p_01A_Honorarios(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' The IVA charged routine runs before the IVA withheld and honorarium ISR
                    ' routines, and all three come after p_01A_Honorarios in the same pass.
                    Call d_51J_IVA_CAUSADO_HONORARIOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    Call d_51F_IVA_RETENIDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    Call d_51G_ISR_HONORARIOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                End If

                ' These closing totals run for every employee with CalcularNomina True, whatever
                ' the mode. In mode A this is the second PERC pass, made after all deductions. In
                ' mode C it is the only PERC pass.
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The regular run finishes with c_CHEQ_NOMINA_ELECTRONICA2_, while the bonus run
                ' uses c_CHEQ_NOMINA_ELECTRONICA_. Both come after PERC and DEDU.
                Call c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            Else
                ' Employees flagged not to be calculated get only this call.
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' MessageBox.Show is modal, so processing stops here until the user closes the box,
            ' then the exception is rethrown to the caller.
            MessageBox.Show("CLS_CRYSTAL_CIS.ProcesarCalculo : " & ex.Message)
            ' A bare Throw rethrows the same exception with its original stack trace, so the
            ' caller sees where the failing routine threw, not this line.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Runs the year-end bonus for one employee against the same shared concept collection, with a
    ''' shorter chain: bonus days, the bonus earning and an adjustment, totals and taxable base, tax
    ''' chosen by concept 30's Reglamento, a few deductions, then closing totals. It has no mode A/C
    ''' split and no gate on PERC or the day totals.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        ' An exception ends this employee's bonus calculation at the failing call. Concepts set
        ' before it keep their values, and the exception is passed on to the caller.
        Try
            'DIAS AUXLIARES

            If mTRABAJADOR.CalcularNomina = True Then
                '------------------------------------DIAS AUXLIARES-------------------------------------------
                Call c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                '------------------------------------------------------------------------------------------------
                '------------------------------------------EMPLEADOS---------------------------------------------

                '-------------------------------DEVENGADO NORMAL--------------------------
                '30 Aguinaldo
                Call p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                ' p_890Z_AJUSTE_ runs after p_30_AGUINALDO_ and before the PERC total, so the
                ' totals are built after both earning calls.
                Call p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' PERC, EXEN and PGR1 run in the same order as in the regular run, before the tax
                ' branch reads concept 30.
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '-------------------------------------PERCEPCIONES DE MENSUAL---------------------------------------------

                '----------------------------------------------------------------------------------------
                '51 ISPT x mes

                If mCONCEPTOS("30").Reglamento = 80 Then

                    ' Reglamento 80 on concept 30 uses the same ISPTProyectaPeriodo choice as the
                    ' regular run. There is no Tabla_Ispt check here, so d_51_ISPT_SegunTabla is
                    ' never called in the bonus run.
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1
                            Call d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2
                            Call d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3
                            Call d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        ' Settings other than 1, 2 or 3 fall through this empty Case Else, leaving
                        ' the bonus without an ISPT call.
                        Case Else

                    End Select

                    '----------------------------------Reglamento 86-----------------------------------------

                ElseIf mCONCEPTOS("30").Reglamento = 86 Then
                    ' Reglamento 86 calls only d_51x_REGLAMENTO_86_. Any Reglamento other than 80
                    ' or 86 skips tax altogether and goes straight to the deductions.
                    Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                '----------------------------------------------------------------------------------------
                '----------------------------------------------------------------------------------------
                'PENSIONES
                Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' d_55, d_63 and d_90 run with no gate on PERC or the day totals. In the regular
                ' run, d_55 and d_90 sit inside the gate.
                Call d_63_PRES_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'DESCUNTOS
                Call d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' d_590Z_AJUSTE_ is the last deduction call, placed before DEDU so the deductions
                ' total is built after it.
                Call d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                '----------------------------------------------------------------------------------------------------------------
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' PERC runs a second time here, after the deduction routines, and is followed by
                ' DEDU and then the pay routine.
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Here c_DOS_POR_CIENTO_SN_ runs after c_CHEQ_NOMINA_ELECTRONICA_, whereas the
                ' regular run calls it before its closing totals.
                Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                ' Not-calculated employees get only this call, the same routine the regular run
                ' uses in that case.
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' The modal box holds the run until the user closes it.
            MessageBox.Show("ProcesarCalculoAguinaldo : " & ex.Message)
            ' The bare Throw keeps the original stack trace for the caller.
            Throw
        End Try
    End Sub

End Class
