' Calculates one worker's payroll and year-end bonus through the I_FORMULARIO interface, writing
' results into the shared concepts collection that every helper receives. A payroll run goes in a
' fixed order: day counters first, then earnings, then totals of earnings, exempt and taxed
' amounts, then income tax and other deductions, then provisions, and finally the totals and net
' pay. Each helper reads concepts filled by earlier steps, so the order of calls matters. The
' first letter of gPARAMS02.Modo_Operacion picks the earnings and deductions block. Both entry
' points skip everything for a worker whose CalcularNomina flag is off and record that worker
' through c_NO_CALCULADO_INCAPACITADO instead.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports Microsoft.VisualBasic
Partial Public Class CLS_PELRELIA_033
    Implements I_FORMULARIO
    ''' <summary>
    ''' The signature takes mSALDOS, mHORAsEXTRAS, mANUALES in that order, but most helpers take
    ''' mANUALES, mSALDOS, mHORAsEXTRAS. Keep the helper order when adding calls, because these are
    ''' different collection types and a swap will not type-check. Everything is written into
    ''' mCONCEPTOS, which acts as the running state for the whole calculation.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try
            ' When CalcularNomina is False, none of the steps below run and only the
            ' not-calculated routine in the Else branch writes to mCONCEPTOS.
            If mTRABAJADOR.CalcularNomina Then
                ' The day-count concepts are filled for every operating mode, including "C" and
                ' any other first letter. Later earnings and the deduction gate on DNOM, DVIG and
                ' DVAC read them, so they must stay ahead of the earnings block.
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
                ' DVIG and DNOM come after every absence, leave and vacation counter. This lets
                ' them depend on the values those earlier steps already stored in mCONCEPTOS.
                c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Both tests are trimmed text comparisons. Categoria "SEMANAL " with TipoNomina 3
                ' runs the seventh-day counter, while TipoNomina 6 skips it. Any non-weekly
                ' category skips it whatever the type.
                If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                    c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' Mid takes only the first character, so "A" and "AX" both select this block. An
                ' empty Modo_Operacion gives "" and matches neither this block nor the "C" block.
                ' In that case only the day counters and the final totals run.
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then '--- caso ANORMAL
                    ' The earnings helpers run in a fixed sequence: base pay and fees first, then
                    ' the day-based discounts and leave, then compensations, premiums and
                    ' vouchers. All of them finish before fnAplicaPercepciones and the
                    ' PERC/EXEN/PGR1 totals, so every earning is written before it is summed.
                    p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                                mANUALES, mSALDOS, mHORAsEXTRAS, "N") '- SUELDO del TRABAJADOR
                    p_01A_Honorarios(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                                             mANUALES, mSALDOS, mHORAsEXTRAS) '- HONORARIOS
                    p_01B_HonorariosAsimilables(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                                                        mANUALES, mSALDOS, mHORAsEXTRAS) '- HONORARIOS ASIMILABLES

                    ' This uses the same condition as the seventh-day counter above. The payment
                    ' step therefore only runs when its day concept was computed in the same pass.
                    If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                        p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                                                mANUALES, mSALDOS, mHORAsEXTRAS) '- SEPTIMO DIA de PAGO (SEMANALES)
                    End If

                    p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                                              mANUALES, mSALDOS, mHORAsEXTRAS)  '- DESCUENTO por FALTAS INJUSTIFICADAS

                    p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                                          mANUALES, mSALDOS, mHORAsEXTRAS)  '- FALTAS JUSTIFICADAS (INCAP E G)

                    p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                                                  mANUALES, mSALDOS, mHORAsEXTRAS)  '- INCAPACIDAD por MATERNIDAD

                    p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                                          mANUALES, mSALDOS, mHORAsEXTRAS)  '- INCAPACIDADES de RIESGO de TRABAJO

                    p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                                                   mANUALES, mSALDOS, mHORAsEXTRAS)  '- PERMISO POR MUERTE de FAMILIAR

                    p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                                                 mANUALES, mSALDOS, mHORAsEXTRAS)  '- PERMISO SIN SUELDO

                    p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                                           mANUALES, mSALDOS, mHORAsEXTRAS)  '- RETARDOS --

                    p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                                             mANUALES, mSALDOS, mHORAsEXTRAS)  '- SUSPENSION

                    p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                                                 mANUALES, mSALDOS, mHORAsEXTRAS)  '- PERMISO CON SUELDO

                    p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                                                 mANUALES, mSALDOS, mHORAsEXTRAS)  '- PERMISO POR PATERNIDAD

                    p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                                            mANUALES, mSALDOS, mHORAsEXTRAS) '- COMISIONES
                    p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                                               mANUALES, mSALDOS, mHORAsEXTRAS) '- CUARTOS EXTRAS PERMANENTES

                    p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                                                mANUALES, mSALDOS, mHORAsEXTRAS, "N") '- DIAS PENDIENTES
                    p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                                                  mANUALES, mSALDOS, mHORAsEXTRAS) '- REMBOLSOS de INFONAVIT

                    p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                                                 mANUALES, mSALDOS, mHORAsEXTRAS) '- COMPENSACION RENTA (RET)
                    p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                                                 mANUALES, mSALDOS, mHORAsEXTRAS) '- COMPENSACION EXTRAORDINARIA (EXT)

                    ' The overtime helpers here receive only the overtime collection, not the
                    ' yearly or balance collections.
                    p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS) '- Horas Extras (HRE DBL TRP)

                    p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                                                 mANUALES, mSALDOS, mHORAsEXTRAS) '- Horas Dobles

                    p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS) '- Horas Extras Fijas

                    p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '- Compensacion Salario
                    p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                                                         mANUALES, mSALDOS, mHORAsEXTRAS) '- Compensacion Ejecutivo
                    p_13A_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '- Compensacion Ejecutivo
                    p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '- Compensacion Renta
                    p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '- Turnos Dobles
                    p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '- Devolucion Fonacot
                    p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '- Compensacion Gratificacion
                    p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '- Compensacion Temporal
                    p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '- Festivo Sindical
                    p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '- Descanso Trabajado
                    p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '- Prima Domicinical

                    ' This is the reverse of the seventh-day test. A weekly period of TipoNomina 6
                    ' gets proportional vacation and year-end bonus paid inside the payroll, and
                    ' gets no seventh-day payment. Other weekly types get the seventh day and skip
                    ' these two steps.
                    If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim = "6" Then

                        p_20A_VacacionesProporcionNom(mTRABAJADOR, mPERIODO, mCONCEPTOS) '- VACACIONES

                        p_30_AGUINALDONOM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES) '- AGUINALDO

                    End If

                    ' The calendar vacation step runs for every period type, regardless of the
                    ' weekly/type-6 branch just above.
                    p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '-- VACACIONES CALENDARIO

                    p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES) '-- PRIMA VACACIONAL

                    p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '- PRIMA VACACIONAL DE AÑOS ANTERIORES
                    p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '- Premio Productividad
                    p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '- Gratificacion 10 de Mayo
                    p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '- Descuento Pago en Excesco
                    p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '- INCENTIVO

                    p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '- Ayuda Renta
                    p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '- Ayuda Gasolina
                    p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '- Ayuda Transporte
                    p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '- Utiles Escolares
                    p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '- Ayuda Defuncion
                    p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '- BONO
                    p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '- Bono Productividad
                    p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '- Otras Percepciones

                    p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '- Gratificacion Especial
                    p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '- Gratificacion Retiro

                    p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                                                   mANUALES, mSALDOS, mHORAsEXTRAS)  '- PREMIOS

                    p_40B_PREMIO_PUNTUALIDAD_A_(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                                                           mANUALES, mSALDOS, mHORAsEXTRAS)  '- PREMIOS

                    p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                                                  mANUALES, mSALDOS, mHORAsEXTRAS) '- Premio de Asistencia

                    p_41A_PREMIO_ASISTENCIA_A_(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                                                          mANUALES, mSALDOS, mHORAsEXTRAS) '- Premio de Asistencia
                    p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                                                          mANUALES, mSALDOS, mHORAsEXTRAS) '- Premio de Asistencia
                    p_41C_PREMIO_ASISTENCIA_CC_(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                                                          mANUALES, mSALDOS, mHORAsEXTRAS) '- Premio de Asistencia
                    p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                                                          mANUALES, mSALDOS, mHORAsEXTRAS) '- Premio de Productividad
                    p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                                                          mANUALES, mSALDOS, mHORAsEXTRAS) '- Premio de Productividad

                    p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                                             mANUALES, mSALDOS, mHORAsEXTRAS, "N")  '- Fondo de Ahorro
                    p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '- VALES DE GASOLINA

                    p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                                               mANUALES, mSALDOS, mHORAsEXTRAS) '- Vales de Despensa 
                    p_45A_ComplementoVales(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                                                   mANUALES, mSALDOS, mHORAsEXTRAS)  '- COMPLEMENTO DE VALES

                    p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                                                    mANUALES, mSALDOS, mHORAsEXTRAS)  '- RECUPERACION DE INFONAVIT (X INGRESOS )


                    ' This runs after every individual earning helper and before the earning
                    ' totals, so whatever it applies is counted in PERC, EXEN and PGR1.
                    fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                                                 mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                    ' The order here matters: the total of earnings is computed first, then the
                    ' exempt part, then the taxed part. The tax steps further down read these
                    ' values.
                    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                        'PERC       | Suma de PERCEPCIONES
                    c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                      'PEXG11     | Percepciones Exentas de Impuesto Sobre la Renta
                    c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' This voucher deduction runs before the gate below, so it is applied even
                    ' when a worker has no earnings or no payable days.
                    d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Deductions and taxes run only when PERC is nonzero and at least one of DNOM,
                    ' DVIG, DPEND or DVAC is nonzero. Example: PERC 1500 with DVAC 3 and the other
                    ' three at 0 passes. PERC 0 with DNOM 7 skips everything to the matching End
                    ' If. All four keys are looked up by name, so each must be present in
                    ' mCONCEPTOS.
                    If mCONCEPTOS("PERC").Total <> 0 And (mCONCEPTOS("DNOM").Total <> 0 Or mCONCEPTOS("DVIG").Total <> 0 Or mCONCEPTOS("DPEND").Total <> 0 Or mCONCEPTOS("DVAC").Total <> 0) Then


                        ' Balances and scheduled deductions go through this routine before income
                        ' tax, with True and "N" passed as fixed flags.
                        fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                                                           mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                        ' Only tax table "99" (after trimming) uses the projection setting. Every
                        ' other table code goes to d_51_ISPT_SegunTabla.
                        If mPERIODO.Tabla_Ispt.Trim = "99" Then
                            ' ISPTProyectaPeriodo picks one of three tax methods. A value other
                            ' than 1, 2 or 3 matches no Case, so no main income-tax step runs on
                            ' the "99" table.
                            Select Case gPARAMS02.ISPTProyectaPeriodo
                                Case 1
                                    d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)          'IMPUESTO SOBRE LA RENTA
                                Case 2
                                    d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 3
                                    d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                            End Select
                        Else
                            d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If

                        ' The extra tax steps always run after the main income tax, whichever
                        ' method was chosen. This covers the article-based adjustment, severance,
                        ' annual adjustment and the monthly employment-subsidy adjustments.
                        d_51B_ISR_RLISR_ART_148142_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51C_ISR_INDEM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' The credit and annual adjustments come after every tax step above, then
                        ' social-security quotas, then the remaining fixed deductions.
                        d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                        d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        ' The social-security quota step also takes the "N" flag used by the other
                        ' mode-dependent helpers.
                        d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                                          mANUALES, mSALDOS, mHORAsEXTRAS, "N")  '- CUOTAS IMSS

                        d_52A_IMSS_CESENTIA_VEJEZ_(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                                                           mANUALES, mSALDOS, mHORAsEXTRAS)  '- CUOTAS IMSS CESENTIA Y VEJEZ 
                        d_52D_DEVOLUCION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                                                       mANUALES, mSALDOS, mHORAsEXTRAS)              '- DEVOLUCION IMSS
                        d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                                                           mANUALES, mSALDOS, mHORAsEXTRAS)  '- CUOTA SINDICAL EXTRAORD
                        d_53B_CUOTA_SINDICAL_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)           '- CUOTA SINDICAL DEFUNCION
                        d_53C_SEGURO_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_53D_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' The savings-fund deduction is the one step in this group that gets both
                        ' balances and yearly concepts, in the order mSALDOS then mANUALES.
                        d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)     '--FONDO de AHORRO
                        d_54D_ANTICIPO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '- Pension Alimenticia

                        ' The housing-credit deduction, its reimbursement and its complement run
                        ' in this order, each after the tax and quota steps.
                        d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_56B_REEMBOLSO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                                                     mANUALES)  '- Cuota Sindical de 1% y 0.5%
                        d_58A_SEGURO_VIDA_CROC_(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                                                        mANUALES)  '- Seguro de Vida CROC

                        d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS) ' - Comedor de Empleados

                        d_60A_SEGURO_VIDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '- Seguro de Vida
                        d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '- ANTICIPOS DE SUELDO
                        d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '- Otras Deducciones
                        d_65A_GASTOS_FUNERALES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS) '- Gastos Funerales
                        d_65B_ANTICIPO_CAJA_CHICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_65F_ReposicionTarjeta_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES) '- Seguro de Vivienda
                        d_67_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '- Habitacion
                        d_68_RESPONSABILIDADES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '- Credito x Responsabilidad
                        d_68A_DESCUENTO_DENTISTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '- Servicio Dental
                        d_69_DESCUENTO_TIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '- Descuentos Tienda

                        d_70_SEGURO_AUTOMOVIL_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '- Altas y Bajas de Seguro de Automoviles
                        d_71D_DESCUENTO_CALZADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '- Descuento en Calzado

                        d_72_FUNCIONARIOS_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '- Prestamo Funcionarios y Empleados
                        d_73_CUOTA_REPOSICION_EQ_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '- Cuota de Reposicion de Equipo
                        d_74_UNIFORMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '- Uniformes
                        d_75_DESCUENTOS_COMEDOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '- Descuentos Comedor

                        d_77_CUOTA_SINDICAL_MUSICOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '- Cuota Sindical Musicos
                        d_78_ESTACIONAMIENTO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '- Cuota por derecho de Estacionamiento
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

                        ' The two payroll-advance discount steps close the deduction sequence
                        ' inside the gate.
                        d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '- Descuento Anticipo de Nomina
                        d_91_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '- Descuento Anticipo de Nomina

                    End If


                    ' The provisions and the remaining calculations run for every "A" worker,
                    ' outside the deduction gate, so they are computed even when deductions were
                    ' skipped.
                    c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)    '-- PROVISION de infonavit
                    c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)    '-- PROVISION de Aguinaldo
                    c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '- PROVISION de PVacacional
                    c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)     '-- PROVISION de SAR
                    c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    c_AYDE_Deportes_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End If  'MODO OPERACION ANORMAL
                ' This is checked separately rather than with ElseIf. Since Mid returns one
                ' character, at most one of the two blocks runs. Mode "C" only computes fees and
                ' their VAT and income tax, with none of the general earnings or deductions.
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "C" Then

                    ' The fee step is the same call used in mode "A". Here it is the only earning,
                    ' and the VAT caused, the VAT withheld and the fee income tax are applied to
                    ' it in that order.
                    p_01A_Honorarios(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                                             mANUALES, mSALDOS, mHORAsEXTRAS) '- HONORARIOS

                    d_51J_IVA_CAUSADO_HONORARIOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                                                          mANUALES, mSALDOS, mHORAsEXTRAS)

                    d_51F_IVA_RETENIDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                                                mANUALES, mSALDOS, mHORAsEXTRAS)  '- IVA RETENIDO

                    d_51G_ISR_HONORARIOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS,
                                                  mANUALES, mSALDOS, mHORAsEXTRAS) '- IMPUESTO SOBRE LA RENTA (HONORARIOS)

                End If
                ' The final totals run for every mode, including a mode that matched neither
                ' block. For mode "A", PERC is summed again after all deductions and provisions,
                ' then DEDU, and then net pay (CHEQ) from both.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)            'PERC       | Suma de PERCEPCIONES
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)             'DEDU       | Suma de DEDUCCIONES
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)     'CHEQ       | Neto a Pagar
            Else
                ' This branch handles only workers whose CalcularNomina flag is False. Nothing
                ' else is written for them in this pass.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS) '-------------- ASIMILABLE A TRABAJDOR- INCAPACITADO
            End If 'CALCULAR NOMINA
        Catch ex As Exception
            ' The error is shown to the user with its message, then Throw rethrows the same
            ' exception with its original stack trace. The caller still sees the failure and can
            ' stop or skip the worker. The message box blocks until it is dismissed.
            MessageBox.Show("CLS_PELRELIA_033.ProcesarCalculo : " & ex.Message)
            Throw
        End Try
    End Sub 'ProcesarCalculoNomina
    ''' <summary>
    ''' This is the year-end bonus run. It uses the same argument order and the same CalcularNomina
    ''' gate as the payroll run, but a much shorter chain: bonus days, bonus, adjustment, totals,
    ''' tax, a few deductions, then net pay.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try
            If mTRABAJADOR.CalcularNomina Then
                ' Bonus days are computed before the bonus amount, so the bonus step can read them
                ' from mCONCEPTOS.
                c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)             'Dias de Aguinaldo a Pagar al empleado
                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)          '- AGUINALDO
                ' The earnings adjustment comes after the bonus and before the totals, so it is
                ' counted in PERC.
                p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                     '- Ajuste x Otras Percepciones

                ' As in the payroll run, the total of earnings, the exempt part and the taxed part
                ' are computed in this order, ahead of the tax.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                        'PERC       | Suma de PERCEPCIONES
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                      'PEXG11     | Percepciones Exentas de Impuesto Sobre la Renta
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                  'PGR1       | Percepciones Gravadas de Impuesto Sobre la Renta

                ' The tax method depends on the Reglamento field of concept "30". A value of 80
                ' uses the same three projection choices as payroll, 86 uses the regulation-86
                ' routine, and any other value applies no income tax. There is no earnings or days
                ' gate here, unlike in the payroll run.
                If mCONCEPTOS("30").Reglamento = 80 Then

                    ' An ISPTProyectaPeriodo outside 1 to 3 again matches no Case, so the
                    ' Reglamento 80 path would apply no tax.
                    Select Case gPARAMS02.ISPTProyectaPeriodo

                        Case 1
                            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)          'IMPUESTO SOBRE LA RENTA
                        Case 2
                            d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3
                            d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                    End Select
                ElseIf mCONCEPTOS("30").Reglamento = 86 Then
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' Only a few deductions apply to the bonus: alimony, savings-fund loans, the
                ' payroll advance discount and a final deduction adjustment.
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '- Pension Alimenticia
                d_63_PRES_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '- Prestamos otorgados por la Empresa

                d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The totals are recomputed after the deductions. Net pay here uses
                ' c_CHEQ_NOMINA_ELECTRONICA_, not the "2" routine used in the payroll run.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)            'PERC       | Suma de PERCEPCIONES
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)             'DEDU       | Suma de DEDUCCIONES
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)     'CHEQ       | Suma Final de Percepciones
                ' The two-percent step runs after net pay is computed. In the payroll run, the
                ' same step runs inside the "A" block, before the final totals.
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS) '-------------- ASIMILABLE A TRABAJDOR- INCAPACITADO
            End If 'CALCULAR NOMINA
        Catch ex As Exception
            ' The same show-then-rethrow handling as the payroll run is used, with this method's
            ' own name in the message.
            MessageBox.Show("ProcesarCalculoAguinaldo : " & ex.Message)
            Throw
        End Try
        '--------------------------------------------------------------- AGUINALDO
    End Sub 'ProcesarCalculoAguinaldo
End Class
