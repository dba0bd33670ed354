' Runs the payroll calculation for one worker through a fixed sequence of calculation steps. There
' are two entry points: a regular payroll run and a shorter run built around concept 30. Every
' step reads and writes the same mCONCEPTOS collection, keyed by concept code, so each step can
' use totals left by the steps before it. The global gPARAMS02 picks the operating mode and the
' income tax method. A worker whose CalcularNomina flag is not True gets only
' c_NO_CALCULADO_INCAPACITADO. Any exception is shown to the user and then rethrown.
Imports Espirit_INVERT
Imports LORVAVEX.ESPIRIT.CONSTANTES
Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports System.Math
Imports LORVAVEX.BaseDatos
Imports LORVAVEX.ESPIRIT.El_Motor
Imports System.Windows.Forms
Partial Public Class CLS_CRYSTAL_MOS
    Implements I_FORMULARIO

#Region "PROCESO DEL CALCULO DE LA NOMINA"

    ''' <summary>
    ''' Order matters throughout. Every day count runs before any pay item, pay items run before the
    ''' totals, and the totals run before deductions. Any exception ends the run early, leaving
    ''' mCONCEPTOS partly filled, and is passed on to the caller.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        ' The Try covers the whole run, including the flag check. Any exception from a step lands
        ' in the single Catch below, which stops every step after it.
        Try


            '::: Calcula la Nomina
            If mTRABAJADOR.CalcularNomina = True Then

                '::: Dias Trabajados
                '_________________________

                c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The day counts do not depend on the operating mode. They run before the
                ' Modo_Operacion checks, so they are filled in both the "A" and the "C" runs.
                c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' These counts for absences, incapacities and permits all run ahead of c_DVIG_ and
                ' c_DNOM_. Any later step that reads one of them finds it already in mCONCEPTOS.
                ' Moving a count below those steps would leave it unset when they run.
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

                ' DVAC is one of the four day totals checked by the deduction gate further down. A
                ' worker with only vacation days in the period can still get deductions, provided
                ' PERC is nonzero.
                c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                '::: Dias de Vigencia
                '_________________________
                '::: Obtiene los Dias del Procesamiento
                c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' DNOM and DVIG also feed the deduction gate. Deductions run only when PERC is
                ' nonzero and at least one of DNOM, DVIG, DPEND or DVAC is nonzero.
                c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '::: Calculo del Septimo dia para el Periodo Semanal


                If (mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString().Trim <> "6") Then
                    ' Runs only when the trimmed Categoria is exactly "SEMANAL" and TipoNomina, as
                    ' trimmed text, is not "6". The comparison is case-sensitive, so "Semanal"
                    ' skips it. The And does not short-circuit, so both sides are always
                    ' evaluated, and a Nothing Categoria throws here and ends up in the Catch.
                    c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                '::: Calcula el SUELDO
                '_________________________
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then

                    ' Only the first character of Modo_Operacion is tested. "A" runs this full
                    ' payroll block and "C" runs the fee block below. Any other first character
                    ' skips both and goes straight to the final totals. The trailing "N" is passed
                    ' the same way to p_05, p_42, fnAplicaPercepciones,
                    ' fnAplicaSaldoSyDeducciones, d_51_ISPT_ProyectaSUBSMen and d_52_Imss.
                    p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    '::: Honorarios
                    p_01A_Honorarios(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' Both fee steps are called for every worker in mode "A". Whether either one
                    ' adds an amount depends on checks inside those methods.
                    p_01B_HonorariosAsimilables(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' Uses the same condition as the seventh-day count above. For a given period,
                    ' p_02_SeptimoDia runs exactly when c_SEPD_SeptimoDia ran.
                    If (mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString().Trim <> "6") Then
                        p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    End If

                    ' These absence and permit items run after p_01_Sueldo and after every day
                    ' count. A step that needs the salary concept, or the matching day count,
                    ' already finds it in mCONCEPTOS.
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

                    '::: Compensaciones
                    p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '::: Cuartos Extras
                    p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    '::: Pagos Pendientes
                    p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    '::: Rembolso de Infonavit
                    p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    '::: Compensaciones jornada Retenida
                    p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    '::: Compensacion en Domingo por Extemporanea
                    p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '::: Horas Extras
                    p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)


                    ' Runs between the general overtime step and the fixed overtime step. Only
                    ' p_10_HORAS_EXTRAS_ and p_10C_ receive the overtime collection without the
                    ' yearly and balance collections.
                    p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '::: Horas Extras
                    p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)


                    '::: Compensacion de Salario
                    p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '::: Compensacion Ejecutiva
                    p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' p_13_ and p_13A_ are separate methods with different parameter lists. The
                    ' second receives only the worker, the period and the concepts.
                    p_13A_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '::: Compensacion por Renta
                    p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    '::: Turno Doble
                    p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '::: Devolucion Fonacot
                    p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' These items receive only the worker, the period and the concept collection.
                    ' Anything they need from balances or overtime must already be in mCONCEPTOS.
                    p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '::: Descanso Trabajador
                    p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '::: Prima Dominical

                    p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '::: Vacaciones
                    If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString().Trim = "6" Then
                        ' This is the exact complement of the seventh-day condition. For example,
                        ' Categoria "SEMANAL" with TipoNomina 6 skips c_SEPD_ and p_02_SeptimoDia
                        ' but runs these two steps. TipoNomina 1 does the opposite. For any other
                        ' category neither pair runs here.
                        p_20A_VacacionesProporcionNom(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' p_30_AGUINALDONOM_ is reached only through this branch.
                        ' ProcesarCalculoAguinaldo uses p_30_AGUINALDO_ instead.
                        p_30_AGUINALDONOM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    End If
                    ' Runs for every period category and type, after the proportional vacation
                    ' step whenever that step ran.
                    p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '::: Prima Vacacional
                    p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    ' Runs right after p_21_PRIMA_VACACIONAL_, without the yearly collection that
                    ' the first step receives.
                    p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '::: Premio de Productividad
                    p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '::: Gratificacion
                    p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '::: Devolucion de Descuentos Sueldo en Exceso
                    p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '::: Incentivos
                    p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '::: AYUDA DE RENTA
                    p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' These three items sit with the rent allowance step and take only the worker,
                    ' the period and the concepts.
                    p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    '::: Ayuda por Defuncion
                    p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' p_29_BONO_ and p_29_OTRAS_PERCEPCIONES_ share a numeric prefix but are
                    ' separate methods. Search by the full name.
                    p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' The punctuality, attendance and productivity premiums all receive the full
                    ' set of collections, including balances and overtime. They run after the day
                    ' counts they may depend on.
                    p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_40B_PREMIO_PUNTUALIDAD_A_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_41A_PREMIO_ASISTENCIA_A_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_41C_PREMIO_ASISTENCIA_CC_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    '::: Aporte Fondo de Ahorro
                    p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    ' Runs between the savings fund contribution and the food voucher steps. It
                    ' takes no yearly or balance data.
                    p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '::: Vales de Despensa
                    p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' Runs right after p_45_ValesDespensa, so any amount it reads from that step
                    ' is already set.
                    p_45A_ComplementoVales(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '::: Subsidio por Incapacidad
                    p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '::: Ajuste la Nomina
                    p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' This perception-side reimbursement runs after the net salary adjustment. The
                    ' deduction-side d_56B_REEMBOLSO_INFONAVIT_ is a separate call inside the
                    ' deduction gate.
                    p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '::: Aplica Percepciones del Sistema
                    fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                    '::: Totaliza Percepciones
                    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The exempt part and the taxable part are computed after c_PERC_ has totalled
                    ' the perceptions. A perception step placed after this point is left out of
                    ' PERC until the second c_PERC_ call near the end, and is never reflected in
                    ' EXEN or PGR1.
                    c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    ' This voucher step sits outside the deduction gate, so it runs even when PERC
                    ' is zero. d_53D_VALES_DESPENSA_ inside the gate runs only when the gate
                    ' passes.
                    d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '::: Aplica Deducciones
                    '::: Nomina y Saldos
                    If (mCONCEPTOS("PERC").Total <> 0 And (mCONCEPTOS("DNOM").Total <> 0 Or mCONCEPTOS("DVIG").Total <> 0 Or mCONCEPTOS("DPEND").Total <> 0 Or mCONCEPTOS("DVAC").Total <> 0)) Then

                        ' Gate example: PERC 1500 with DNOM 0, DVIG 0, DPEND 0 and DVAC 7 passes.
                        ' PERC 1500 with all four at zero skips every deduction, but the
                        ' provisions below still run. The Or and And do not short-circuit, so all
                        ' five concepts are looked up every time.
                        fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                        '::: Impuesto Sobre la Renta
                        '::: Calcula de Manera Normal el Impuesto
                        If mPERIODO.Tabla_Ispt.Trim = "99" Then
                            ' Used only when the trimmed Tabla_Ispt is "99". ISPTProyectaPeriodo
                            ' picks method 1, 2 or 3. Any other value matches no Case, so no
                            ' income tax step runs here and no error is raised.
                            Select Case gPARAMS02.ISPTProyectaPeriodo
                                Case 1
                                    d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 2
                                    d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 3

                                    d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")

                            End Select
                        Else  '::: Calcula el Impuesto segun la Tabla Seleccionada
                            ' Any Tabla_Ispt other than "99" goes to the table-based calculation,
                            ' whatever ISPTProyectaPeriodo holds.
                            d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If

                        ' These follow-up tax and subsidy adjustments run after the main tax step,
                        ' whichever branch produced it.
                        d_51B_ISR_RLISR_ART_148142_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        d_51C_ISR_INDEM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        ' In the regular run this step runs for every worker who passes the gate.
                        ' In ProcesarCalculoAguinaldo it runs only when concept 30 has Reglamento
                        ' 86.
                        d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' d_51C_, d_51D_ and d_51E_ each name two different methods here, for
                        ' example d_51C_ISR_INDEM_ and d_51C_AJUSTE_CREDITO_. Match by the full
                        ' name when tracing a concept.
                        d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                        d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        '::: Imss
                        d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                        ' Runs after d_52_Imss, so it follows the main social security deduction
                        ' in mCONCEPTOS.
                        d_52A_IMSS_CESENTIA_VEJEZ_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        '::: Devolucion Imss
                        d_52D_DEVOLUCION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        '::: Cuota Sindical Extraordinaria
                        d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        '::: Cuota Sindical por Defuncion
                        d_53B_CUOTA_SINDICAL_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '::: Seguro de Vida por Defunciones
                        d_53C_SEGURO_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                        '::: Vales de Despensa
                        d_53D_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '::: Fondo de Ahorro
                        d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                        ' The advance on the savings fund is deducted after the regular fund
                        ' deduction.
                        d_54D_ANTICIPO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '::: Pension Alimenticia
                        d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '::: Credito de INFONAVIT
                        d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        ' Runs after the INFONAVIT credit and before its complement. Deductions
                        ' that build on one another should keep this order.
                        d_56B_REEMBOLSO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '::: Complemento de INFONAVIT
                        d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        '::: Cuota Sindical
                        d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        ' The CROC life insurance and the other union discounts follow the main
                        ' union fee. They all receive the yearly collection.
                        d_58A_SEGURO_VIDA_CROC_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        d_58B_OTROS_DESCUENTOS_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        '::: Servicio de Comedor
                        d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '::: Seguro de Vida
                        d_60A_SEGURO_VIDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                        '::: Anticipos de Sueldo
                        d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '::: Otras Deducciones
                        d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        '::: Gastos Funerales
                        d_65A_GASTOS_FUNERALES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                        ' This group runs after the general other deductions and the funeral
                        ' expenses. Only d_65A_ receives the balances.
                        d_65B_ANTICIPO_CAJA_CHICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_65F_ReposicionTarjeta_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        '::: Seguro de Vivienda
                        d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        '::: Descuento de Habitacion
                        d_67_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        '::: Responsabilidades
                        d_68_RESPONSABILIDADES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' Runs after d_68_RESPONSABILIDADES_. It takes only the worker, the period
                        ' and the concepts.
                        d_68A_DESCUENTO_DENTISTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        '::: Descuento Tienda
                        d_69_DESCUENTO_TIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '::: Seguro de Automovil
                        d_70_SEGURO_AUTOMOVIL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '::: Descuento Calzado
                        d_71D_DESCUENTO_CALZADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' Deduction steps from here to the end of the gate take only the worker,
                        ' the period and the concepts. Any balance or yearly data they use must
                        ' already be in mCONCEPTOS.
                        d_72_FUNCIONARIOS_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        '::: CUOTA REPOSICION EQUIPO
                        d_73_CUOTA_REPOSICION_EQ_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '::: Compra de Uniformes
                        d_74_UNIFORMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '::: DESCUENTOS COMEDOR GENERAL JEFES
                        d_75_DESCUENTOS_COMEDOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' These run after the general staff dining deduction.
                        d_77_CUOTA_SINDICAL_MUSICOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_78_ESTACIONAMIENTO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_78A_PAGO_BOLETOS_AVION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' Runs inside the deduction gate, so it is skipped when PERC or all four
                        ' day totals are zero.
                        d_79_AGUINALDO_SINDICATO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_80_AYUDA_PRO_FAMILIAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' The medical, badge and card deductions run in sequence near the end of
                        ' the gate, after the tax and social security steps.
                        d_81_MULTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_82_GASTOS_MEDICOS_MENORES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_83_GASTOS_MEDICOS_MAYORES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_84_DUPLICADO_GAFETE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_84A_LITE_SUPPORT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_84A_LITE_SUPPORT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_87_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' d_90_ is also called in ProcesarCalculoAguinaldo. d_91_ is called only
                        ' in this regular run.
                        d_91_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    End If


                    '::: Calcula las Provisiones
                    c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The provisions sit inside the mode "A" block but outside the deduction gate.
                    ' They run even when the gate skips every deduction.
                    c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Runs between the vacation provision and the vacation premium provision.
                    c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Listed with the provisions and also run regardless of the deduction gate.
                    c_AYDE_Deportes_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' The last step of the mode "A" block. ProcesarCalculoAguinaldo also calls it
                    ' as its final step.
                    c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End If

                '::: Calculo de Nomina de Ejecutivos
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "C" Then

                    ' In mode "C" only the fee payment and its three tax items run, in this order:
                    ' IVA charged, IVA withheld, then ISR. The day counts above have already run,
                    ' but no percepción totals, gate, provisions or other deductions are computed.
                    p_01A_Honorarios(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    d_51J_IVA_CAUSADO_HONORARIOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    d_51F_IVA_RETENIDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' Fee ISR runs after both IVA steps, so it comes last in this block.
                    d_51G_ISR_HONORARIOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                End If

                ' Runs in every mode. In mode "A" it recomputes PERC a second time, so perceptions
                ' added after the first total are included in the final figure.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Deductions are totalled only here, after both mode blocks.
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The regular run uses c_CHEQ_NOMINA_ELECTRONICA2_. ProcesarCalculoAguinaldo uses
                ' the separate c_CHEQ_NOMINA_ELECTRONICA_.
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else                        '::: Trabajador Incapacitado No se Calcula le Nomina
                ' A worker whose CalcularNomina flag is not True gets only this step: no day
                ' counts, no perceptions and no totals.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' The error is shown in a message box and then rethrown. The steps after the failing
            ' one are skipped, and processing waits until the user closes the box.
            MessageBox.Show("CLS_CRYSTAL_MOS.ProcesarCalculo : " & ex.Message)
            ' Throw with no operand rethrows the caught exception with its original stack trace,
            ' so the caller sees where the failing step actually broke.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Computes the concept 30 days and amount, applies the adjustment, then runs income tax
    ''' according to concept 30's Reglamento and a short list of deductions, re-totalling
    ''' perceptions around the deductions. It does not check Modo_Operacion, compute the regular day
    ''' counts or apply the deduction gate used in ProcesarCalculoNomina. Failures are handled the
    ''' same way: shown, then rethrown.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try

            If mTRABAJADOR.CalcularNomina = True Then

                ' The DAGU day count must run before p_30_AGUINALDO_, which follows it in this
                ' sequence.
                c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                '::: Ajuste de la Nomina
                p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' PERC is totalled after the p_890Z_ adjustment, so the adjusted amount is
                ' included before the exempt and taxable parts are split out.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '::: Totaliza Percepciones
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '::: Impuesto Sobre la Renta
                '::: Calcula de Manera Normal el Impuesto
                If mCONCEPTOS("30").Reglamento = 80 Then
                    ' The tax path depends on concept 30's Reglamento. For example, 80 uses the
                    ' ISPTProyectaPeriodo method, 86 uses d_51x_REGLAMENTO_86_, and any other
                    ' value computes no income tax in this run. As in the regular run, a method
                    ' number other than 1, 2 or 3 also computes nothing.
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1
                            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2
                            d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3

                            d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")

                    End Select
                ElseIf mCONCEPTOS("30").Reglamento = 86 Then
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' These deductions run unconditionally here, even if PERC is zero.
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                ' d_63_PRES_CAJA_AHORRO_ appears only in this run, not in ProcesarCalculoNomina.
                d_63_PRES_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The adjustment deduction runs before the final totals, so the totals that follow
                ' include it.
                d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' PERC is totalled a second time after the deductions, matching the recount at the
                ' end of the regular run.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Runs after the net pay step, as the last step for a worker who is calculated.
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else                        '::: Trabajador Incapacitado No se Calcula le Nomina
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' The message carries a different prefix from the regular run, which tells the two
            ' entry points apart in the message box.
            MessageBox.Show("ProcesarCalculoAguinaldo : " & ex.Message)
            ' Rethrows the same exception after the box is closed. The steps after the failing one
            ' never run, and mCONCEPTOS keeps whatever was already written.
            Throw
        End Try

    End Sub
#End Region
End Class
